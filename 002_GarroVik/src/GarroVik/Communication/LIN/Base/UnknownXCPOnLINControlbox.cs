/*
 * Drives XCP devices on a LIN bus through a shared LIN port wrapper. A separate service channel
 * (send PID 4, request PID 5) pings nodes, assigns node addresses and switches a node's XCP mode
 * on or off. XCP frames always travel as 8-byte LIN frames: TransferData checks sizes and retries,
 * and TransferRawPacket either hands the frame to an attached multicast container or writes it to
 * the node's send PID and sorts the answer into success, error or data.
 * PauseMulticastCommunication picks between container and unicast routing, so many methods set it
 * and restore it in finally blocks. Factory parameters are changed by reading an image, merging
 * values by ID and committing the rebuilt image.
 */
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Base.DataTypes.Fault;
using GarroVik.Communication.LIN.ParameterImage;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.Communication.Wrapper.LIN.DataTypes;
using GarroVik.FlashTool.DataTypes;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO.Ports;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;


namespace GarroVik.Communication.LIN.Base
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class UnknownXCPOnLINControlbox : ControlBoxXCP, IMulticastCBDevice
    {
        /// <summary>
        /// Retry loops here run while i &lt;= retries, so 0 means exactly one attempt. The
        /// constructor uses it for data retries and IsOnline uses it for its single ping.
        /// </summary>
        private const int TRANSFER_RETRIES_CONNECTION_CHECK = 0;
        private const int TIMEOUT_READ = 21;
        private const int TIMEOUT_WRITE = 21;
        private const int TIMEOUT_CONNECTION_CHECK = 35;
        private const int TIMEOUT_BEGIN_PARAMETER_DOWNLOAD = 21;
        private const int TIMEOUT_PARAMETER_COMMIT = 21;
        private const int TIMEOUT_ENTER_BOOTLOADER = 21;
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.UnknownXCPOnLIN;
        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.XCPOnLINDevices;
        /// <summary>
        /// Production data is 32 bytes. It is read either as one ID-memory block or as eight 4-byte
        /// factory parameters (8 × 4 = 32), and ReadProductionData turns it into a 64-character hex
        /// string.
        /// </summary>
        private const int C_PRODUCTION_DATA_LENGTH = 32;
        /// <summary>
        /// Milliseconds ResolveBusCollision waits after broadcasting the S0 command, whether or not
        /// the write succeeded.
        /// </summary>
        private const int C_WEEDING_TIMEOUT = 7000;
        /// <summary>
        /// Default read and write timeout in milliseconds. The constructor applies it to every XCP
        /// timeout and InitSerialInterface applies it to the port when no other value is passed.
        /// </summary>
        private const int C_MIN_LIN_TIMEOUT = 21;
        /// <summary>
        /// Timeout in milliseconds for one service-channel exchange. Every method that uses it
        /// saves the port's previous timeouts first and restores them afterwards.
        /// </summary>
        public const int C_SERVICE_TIMEOUT = 35;
        /// <summary>
        /// Upper bound for service addresses in MulticastConnect. Each address becomes one bit of a
        /// one-byte mask, so only addresses 0 to 7 fit.
        /// </summary>
        protected const int C_XCP_MAX_SLAVES = 8;
        private const byte C_PID_DATAPOOL = 32;
        /// <summary>
        /// Service command codes. A request on C_PID_SERVICE_DEVICE_SEND is [node id, command] or
        /// [node id, command, argument]. The answer read from C_PID_SERVICE_DEVICE_REQUEST echoes
        /// the node id in byte 0 and a status in byte 1; bytes 2 to 5 hold the node's unique ID
        /// hash and byte 6 holds EServicProtoPingExtensions flags.
        /// </summary>
        internal const byte C_SERVICE_CMD_TO_MASTER = 1;
        internal const byte C_SERVICE_CMD_TO_SLAVE = 2;
        internal const byte C_SERVICE_CMD_XCP_ON = 3;
        internal const byte C_SERVICE_CMD_XCP_OFF = 4;
        internal const byte C_SERVICE_CMD_PING = 5;
        internal const byte C_SERVICE_CMD_TIMEOUT = 6;
        internal const byte C_SERVICE_CMD_REASSIGNED = 7;
        internal const byte C_SERVICE_CMD_S0 = 10;
        internal const byte C_SERIVCE_CMD_IDENTIFY = 11;
        /// <summary>
        /// Node IDs for the first byte of a service request. 255 addresses every node (S0 and
        /// multicast XCP_ON), and 254 addresses a node that has no address yet. 254 is also the
        /// exclusive upper bound of the free-address search in Search4SlavesInternal.
        /// </summary>
        internal const byte C_SERVICE_BROADCAST_NODE_ID = 255;
        internal const byte C_SERVICE_MASTER_NODE_ID = 0;
        internal const byte C_SERVICE_UNASSIGNED_NODE_ID = 254;
        /// <summary>
        /// Status values for byte 1 of a service answer. Only C_SERVICE_ACK is compared anywhere in
        /// this class.
        /// </summary>
        internal const byte C_SERVICE_ACK = 255;
        internal const byte C_SERVICE_NACK = 254;
        internal const byte C_SERVICE_BUSY = 253;
        /// <summary>
        /// 170 ms. For user-command protocol 1.2 and later both values are the timeouts returned by
        /// the overridden properties. For older protocols ParameterBeginPostHook instead sleeps
        /// this long.
        /// </summary>
        private const int C_BEGIN_PARA_DOWNLOAD_TIMEOUT_MC = 170;
        private const int C_PARA_COMMIT_TIMEOUT = 170;

        private static string C_DEBUG_NAME = "UNKN_XCP_LIN";
        /// <summary>
        /// Seed pattern passed together with ESeedType.DYNAMIC_MOTION_SYSTEM to every direct
        /// seed/key unlock in this class.
        /// </summary>
        internal static byte[] SEED_PATTERN = new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 };
        /// <summary>
        /// Default value of MultiCastSendAddress.
        /// </summary>
        internal static byte[] C_PID_XCP_SEND = new byte[] { 8 };
        internal static byte[] C_PID_XCP_REQUEST = new byte[] { 9 };
        /// <summary>
        /// Service-channel PIDs are wrapped in one-byte arrays because the port's Write and Read
        /// take the frame ID as a byte array.
        /// </summary>
        public static byte[] C_PID_SERVICE_DEVICE_SEND = new byte[] { 4 };
        public static byte[] C_PID_SERVICE_DEVICE_REQUEST = new byte[] { 5 };
        internal static byte[] C_PID_HS_SEND = new byte[] { 34 };
        internal static byte[] C_PID_HS_REQUEST = new byte[] { 35 };
        /// <summary>
        /// Bases for the per-node PPP frame IDs. GetVersion adds the node's service address to
        /// each, so service address 3 gives send ID 19 and receive ID 27.
        /// </summary>
        public static byte C_PPP_COMMAND = 16;
        public static byte C_PPP_RESPONSE = 24;

        /// <summary>
        /// Bit flags found in byte 6 of a ping answer. Search4SlavesInternal and PingNode test
        /// isMulticastSupported to decide whether multicast can be used.
        /// </summary>
        [Flags]
        public enum EServicProtoPingExtensions : byte
        {
            isMulticastSupported = 1,
            isXcpChannelOpen = 2,
        }

        /// <summary>
        /// Forwards to the static logger with this box's port so the log line names the port. The
        /// caller attributes are passed on explicitly, so the recorded file, member and line are
        /// those of the original call site.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }
        /// <summary>
        /// Wraps the finished string in a Lazy so both overloads end in the same sink.
        /// </summary>
        static private void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Final logging sink. The debug name and thread ID are handed over as Lazy values, so they
        /// are only built if the sink evaluates them.
        /// </summary>
        static private void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            GarroVik.Communication.Communication.ShowAndLogDebugMessage(
                new System.Lazy<string>(() => C_DEBUG_NAME),
                new Lazy<string>(() => GarroVik.Communication.Communication.GetThreadID()),
                s,
                iDebugLevel,
                port,
                e,
                filePath,
                memberName,
                callingLineNum
            );
        }
        /// <summary>
        /// The hex dump is built inside the Lazy, so it costs nothing when the message is filtered
        /// out. BitConverter.ToString formats bytes such as {0x01, 0xA2} as "01-A2"; a null or
        /// empty array logs "null|empty".
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + (data != null && data.Length != 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Set at the start of every TransferRawPacketInternal call. It is true only when a
        /// container is attached and paused, and it makes the unicast write and read use the PPP
        /// multicast frame IDs instead of the node's normal send and receive IDs.
        /// </summary>
        private bool PPPOnMulticast { get; set; } = false;
        /// <summary>
        /// When true, TransferRawPacket runs each raw transfer on a task and waits for it with a
        /// 200 ms limit.
        /// </summary>
        public bool UseTransferThreading { get; set; } = false;
        /// <summary>
        /// When true, commits, parameter-download starts and reads or writes of global or factory
        /// image memory run on a task or thread, each with its own time limit.
        /// </summary>
        public bool UseImageReadWriteThreading { get; set; }

        /// <summary>
        /// For protocol 1.2 and later the getter returns 170 ms, whatever was set. The setter
        /// always stores into the base, and that stored value is used only below 1.2. Example: the
        /// constructor sets 21, so a 1.1 device reads 21 and a 1.2 device reads 170.
        /// </summary>
        protected override int BeginParameterDownloadTimeout
        {
            get
            {
                if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(1, 2)) >= 0)
                {
                    return C_BEGIN_PARA_DOWNLOAD_TIMEOUT_MC;
                }
                else
                {
                    return base.BeginParameterDownloadTimeout;
                }
            }
            set
            {
                base.BeginParameterDownloadTimeout = value;
            }
        }

        /// <summary>
        /// Same version switch as BeginParameterDownloadTimeout: 170 ms from protocol 1.2 on,
        /// otherwise the value stored in the base.
        /// </summary>
        protected override int ParameterCommitTimeout
        {
            get
            {
                if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(1, 2)) >= 0)
                {
                    return C_PARA_COMMIT_TIMEOUT;
                }
                else
                {
                    return base.ParameterCommitTimeout;
                }

            }
            set
            {
                base.ParameterCommitTimeout = value;
            }
        }

        #region IMulticastCBDevice Member
        /// <summary>
        /// Taken from ControlboxVersionInfo; GetVersion fills it from the multicast flag of the
        /// ping answer.
        /// </summary>
        public bool MulticastSupport { get { return ControlboxVersionInfo.MultiCastSupport; } }
        /// <summary>
        /// Multicast counts as active whenever a container is attached. Pausing does not change
        /// this value; it only changes how raw packets are routed.
        /// </summary>
        public override bool MulticastActive { get { return Container != null; } }
        public MulticastCBContainerBase Container { get; set; } = null;

        /// <summary>
        /// While true with a container attached, raw transfers bypass the container and go unicast
        /// over the PPP frame IDs. Callers set it around a call and restore the previous value in
        /// finally.
        /// </summary>
        public bool PauseMulticastCommunication { get; set; } = false;

        /// <summary>
        /// When true, a failed container result in TransferRawPacketInternal is followed by a
        /// unicast attempt. When false, the container's error is returned. IsAlive clears it for
        /// the duration of its connect.
        /// </summary>
        public bool UnicastRetryOnFail { get; set; }

        public IPortWrapper SerialPort => Serial;

        /// <summary>
        /// The bulk read timeout is derived from MinSeparationTime: 9 or less gives a floor of 10,
        /// larger values are divided by 10 with integer division. Example: 250 gives 25.
        /// </summary>
        public int BulkReadTimeout
        {
            get
            {
                if (SGetCommModeInfo.MinSeparationTime <= 9)
                {
                    return 10;
                }
                else
                {
                    return SGetCommModeInfo.MinSeparationTime / 10;
                }
            }
        }
        #endregion
        /// <summary>
        /// Only multicast routing sends spezial Handling, and updates the FlashTool.
        /// All direct communication routings are usual XCP, without any result Handling
        /// </summary>
        public UnknownXCPOnLINControlbox(IPortWrapper oSerialInterfaceInstance) : this(oSerialInterfaceInstance, EDevice.UnknownXCPOnLIN, "Unknown")
        {
        }

        public byte[] MultiCastSendAddress { get; private set; } = C_PID_XCP_SEND;
        public int ChunkSize { get; private set; } = 8;

        /// <summary>
        /// Every timeout starts at 21 ms except the connection check, which gets the 35 ms service
        /// timeout. Data retries are set to 0, so TransferData makes one attempt until someone
        /// changes it.
        /// </summary>
        protected UnknownXCPOnLINControlbox(IPortWrapper oSerialInterfaceInstance, EDevice oCBType, string sCBName) : base(EDeviceClasses.XCPOnLINDevices, oCBType, sCBName)
        {
            Serial = oSerialInterfaceInstance;
            ReadTimeout = C_MIN_LIN_TIMEOUT;
            WriteTimeout = C_MIN_LIN_TIMEOUT;
            ParameterCommitTimeout = C_MIN_LIN_TIMEOUT;
            BeginParameterDownloadTimeout = C_MIN_LIN_TIMEOUT;
            EnterBootloaderTimeout = C_MIN_LIN_TIMEOUT;
            ConnectionCheckTimeout = C_SERVICE_TIMEOUT;
            iTransferRetriesData = TRANSFER_RETRIES_CONNECTION_CHECK;
            InitSupportedProducts();
        }

        /// <summary>
        /// aSlaveAddress must hold at least three bytes: send PID, receive PID and service address,
        /// in that order. Each becomes a one-byte array in a fresh StructVersionInfo that replaces
        /// the current ControlboxVersionInfo. Example: {8, 9, 2} sends on 8, receives on 9 and
        /// pings service node 2.
        /// </summary>
        protected UnknownXCPOnLINControlbox(IPortWrapper oSerialInterfaceInstance, byte[] aSlaveAddress, EDevice oCBType, string sCBName)
            : this(oSerialInterfaceInstance, oCBType, sCBName)
        {
            StructVersionInfo SVersionInfo = new StructVersionInfo(true);
            SVersionInfo.SendAddress = new byte[] { aSlaveAddress[0] };
            SVersionInfo.ReceiveAddress = new byte[] { aSlaveAddress[1] };
            SVersionInfo.ServiceAddress = new byte[] { aSlaveAddress[2] };
            ControlboxVersionInfo = SVersionInfo;
        }

        public UnknownXCPOnLINControlbox(IPortWrapper oSerialInterfaceInstance, byte[] aSlaveAddress) : this(oSerialInterfaceInstance, aSlaveAddress, EDevice.UnknownXCPOnLIN, "Unknown")
        {
        }

        /// <summary>
        /// Copies the three product tables from GetSupportedProducts into the instance properties
        /// inherited from the base class.
        /// </summary>
        private void InitSupportedProducts()
        {
            Dictionary<string, EDevice> dicSupportedCBNameEnum;
            Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName;

            SupportedCBType2ProdInfo = GetSupportedProducts(out dicSupportedCBNameEnum, out dicSupportedCBVariantName);
            SupportedDeviceNameEnums = dicSupportedCBNameEnum;
            SupportedDeviceTypeDeviceVariantDisplayNames = dicSupportedCBVariantName;
        }

        /// <summary>
        /// Builds three tables. dicSupportedCBVariantName maps each of the ten product types to a
        /// STANDARD variant holding one display entry. The returned table maps each device enum to
        /// an SProduct. dicSupportedCBNameEnum is handed back empty.
        /// </summary>
        static public Dictionary<EDevice, SProduct> GetSupportedProducts(
                out Dictionary<string, EDevice> dicSupportedCBNameEnum,
                out Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName)

        {
            Dictionary<EDevice, SProduct> dicSupportedCBType2ProdInfo = new Dictionary<EDevice, SProduct>();


            Dictionary<EInternalProductVariant, List<SDeviceDisplay>> templVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>();
            dicSupportedCBVariantName = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();

            //DMS Generic
            templVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>
            {
                {
                    EInternalProductVariant.STANDARD, new List<SDeviceDisplay>
                    {
                        new SDeviceDisplay(
                            EDevice.Dynamic_Motion,
                            "Dynamic Motion Generic",
                            "Dynamic Motion Generic")
                    }
                }
            };
            dicSupportedCBVariantName.Add(EInternalProductType.DMS_GENERIC, templVariant);

            //DMD500
            templVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>
            {
                {
                    EInternalProductVariant.STANDARD, new List<SDeviceDisplay>
                    {
                        new SDeviceDisplay(
                            EDevice.Dynamic_Motion,
                            "Dynamic Motion DMD500",
                            "Dynamic Motion DMD500")
                    }
                }
            };
            dicSupportedCBVariantName.Add(EInternalProductType.DMS_DMD500, templVariant);

            //DMD660
            templVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>
            {
                {
                    EInternalProductVariant.STANDARD, new List<SDeviceDisplay>
                    {
                        new SDeviceDisplay(
                            EDevice.Dynamic_Motion,
                            "Dynamic Motion DMD660",
                            "Dynamic Motion DMD660")
                    }
                }
            };
            dicSupportedCBVariantName.Add(EInternalProductType.DMS_DMD660, templVariant);

            //DMG90
            templVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>
            {
                {
                    EInternalProductVariant.STANDARD, new List<SDeviceDisplay>
                    {
                        new SDeviceDisplay(
                            EDevice.Dynamic_Motion,
                            "Dynamic Motion DMG90",
                            "Dynamic Motion DMG90")
                    }
                }
            };
            dicSupportedCBVariantName.Add(EInternalProductType.DMS_DMG90, templVariant);

            //DMD inline generic
            templVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>
            {
                {
                    EInternalProductVariant.STANDARD, new List<SDeviceDisplay>
                    {
                        new SDeviceDisplay(
                            EDevice.DMDinline,
                            "DMDinline-Generic",
                            "DMDinline-Generic")
                    }
                }
            };
            dicSupportedCBVariantName.Add(EInternalProductType.DM_INLINE_GENERIC, templVariant);

            //Singlestage
            templVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>
            {
                {
                    EInternalProductVariant.STANDARD, new List<SDeviceDisplay>
                    {
                        new SDeviceDisplay(
                            EDevice.DMDinline,
                            "DMDinline-S",
                            "DMDinline-S")
                    }
                }
            };
            dicSupportedCBVariantName.Add(EInternalProductType.DM_INLINE_SINGLESTAGE, templVariant);

            //Dualstage
            templVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>
            {
                {
                    EInternalProductVariant.STANDARD, new List<SDeviceDisplay>
                    {
                        new SDeviceDisplay(
                            EDevice.DMDinline,
                            "DMDinline-D",
                            "DMDinline-D")
                    }
                }
            };
            dicSupportedCBVariantName.Add(EInternalProductType.DM_INLINE_DUALSTAGE, templVariant);

            //DMD inline low voltage generic
            templVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>
            {
                {
                    EInternalProductVariant.STANDARD, new List<SDeviceDisplay>
                    {
                        new SDeviceDisplay(
                            EDevice.DMDinline,
                            "DMDinline-LV-Generic",
                            "DMDinline-LV-Generic")
                    }
                }
            };
            dicSupportedCBVariantName.Add(EInternalProductType.DM_INLINE_LV_GENERIC, templVariant);

            //Singlestage low voltage
            templVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>
            {
                {
                    EInternalProductVariant.STANDARD, new List<SDeviceDisplay>
                    {
                        new SDeviceDisplay(
                            EDevice.DMDinline,
                            "DMDinline-LV-S",
                            "DMDinline-LV-S")
                    }
                }
            };
            dicSupportedCBVariantName.Add(EInternalProductType.DM_INLINE_LV_SINGLESTAGE, templVariant);

            //Dualstage low voltage
            templVariant = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>
            {
                {
                    EInternalProductVariant.STANDARD, new List<SDeviceDisplay>
                    {
                        new SDeviceDisplay(
                            EDevice.DMDinline,
                            "DMDinline-LV-D",
                            "DMDinline-LV-D")
                    }
                }
            };
            dicSupportedCBVariantName.Add(EInternalProductType.DM_INLINE_LV_DUALSTAGE, templVariant);

            // The returned table is keyed by device enum, so the product types that share a device
            // collapse into one SProduct. Its type is whichever product type the enumeration
            // yields first. Every (type, variant) pair then appends its variant, so the four types
            // that share one device add STANDARD four times, and the six that share the other add
            // it six times.
            dicSupportedCBType2ProdInfo = new Dictionary<EDevice, SProduct>();
            foreach (KeyValuePair<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> kvpCBType in dicSupportedCBVariantName)
            {
                foreach (KeyValuePair<EInternalProductVariant, List<SDeviceDisplay>> kvpVar in kvpCBType.Value)
                {
                    foreach (SDeviceDisplay sOffProd in kvpVar.Value)
                    {
                        if (!dicSupportedCBType2ProdInfo.ContainsKey(sOffProd.DeviceType))
                        {
                            // Every supported product gets the same platform type and product
                            // line.
                            EFWPlatformType eFWPlatformType = EFWPlatformType.OFFICE_MODULEKIT;
                            EProductLine eProductLine = EProductLine.OFFICE;
                            dicSupportedCBType2ProdInfo.Add(sOffProd.DeviceType, new SProduct(kvpCBType.Key, new List<EInternalProductVariant>(), eFWPlatformType, eProductLine));
                        }

                        if (dicSupportedCBType2ProdInfo.ContainsKey(sOffProd.DeviceType))
                        {
                            dicSupportedCBType2ProdInfo[sOffProd.DeviceType].ProductVariants.Add(kvpVar.Key);
                        }
                    }
                }
            }
            // Nothing is ever added to this dictionary, so callers receive an empty name table.
            dicSupportedCBNameEnum = new Dictionary<string, EDevice>();

            // Removes the placeholder type keys so that only real product types remain in the
            // variant table.
            if (dicSupportedCBVariantName.ContainsKey(EInternalProductType.NotDefined))
            {
                dicSupportedCBVariantName.Remove(EInternalProductType.NotDefined);
            }
            if (dicSupportedCBVariantName.ContainsKey(EInternalProductType.UNKNOWN))
            {
                dicSupportedCBVariantName.Remove(EInternalProductType.UNKNOWN);
            }

            return dicSupportedCBType2ProdInfo;
        }

        /// <summary>
        /// Returns a new list on every get. Its ten entries list the same product types as
        /// GetSupportedProducts, each paired with the same device enum value.
        /// </summary>
        static public List<SDeviceClassification> SupportedDevices
        {
            get
            {
                return new List<SDeviceClassification>
                {
                    new SDeviceClassification(EDeviceClasses.XCPOnLINDevices, EInternalProductType.DMS_GENERIC, EDevice.Dynamic_Motion, EProductLine.OFFICE, EFWPlatformType.OFFICE_MODULEKIT, true),
                    new SDeviceClassification(EDeviceClasses.XCPOnLINDevices, EInternalProductType.DMS_DMD500, EDevice.Dynamic_Motion, EProductLine.OFFICE, EFWPlatformType.OFFICE_MODULEKIT, true),
                    new SDeviceClassification(EDeviceClasses.XCPOnLINDevices, EInternalProductType.DMS_DMD660, EDevice.Dynamic_Motion, EProductLine.OFFICE, EFWPlatformType.OFFICE_MODULEKIT, true),
                    new SDeviceClassification(EDeviceClasses.XCPOnLINDevices, EInternalProductType.DMS_DMG90, EDevice.Dynamic_Motion, EProductLine.OFFICE, EFWPlatformType.OFFICE_MODULEKIT, true),

                    new SDeviceClassification(EDeviceClasses.XCPOnLINDevices, EInternalProductType.DM_INLINE_GENERIC, EDevice.DMDinline, EProductLine.OFFICE, EFWPlatformType.OFFICE_MODULEKIT, true),
                    new SDeviceClassification(EDeviceClasses.XCPOnLINDevices, EInternalProductType.DM_INLINE_SINGLESTAGE, EDevice.DMDinline, EProductLine.OFFICE, EFWPlatformType.OFFICE_MODULEKIT, true),
                    new SDeviceClassification(EDeviceClasses.XCPOnLINDevices, EInternalProductType.DM_INLINE_DUALSTAGE, EDevice.DMDinline, EProductLine.OFFICE, EFWPlatformType.OFFICE_MODULEKIT, true),
                    new SDeviceClassification(EDeviceClasses.XCPOnLINDevices, EInternalProductType.DM_INLINE_LV_GENERIC, EDevice.DMDinline, EProductLine.OFFICE, EFWPlatformType.OFFICE_MODULEKIT, true),
                    new SDeviceClassification(EDeviceClasses.XCPOnLINDevices, EInternalProductType.DM_INLINE_LV_SINGLESTAGE, EDevice.DMDinline, EProductLine.OFFICE, EFWPlatformType.OFFICE_MODULEKIT, true),
                    new SDeviceClassification(EDeviceClasses.XCPOnLINDevices, EInternalProductType.DM_INLINE_LV_DUALSTAGE, EDevice.DMDinline, EProductLine.OFFICE, EFWPlatformType.OFFICE_MODULEKIT, true),
                };
            }
        }

        /// <summary>
        /// The instance property simply forwards to the static one, so the bootloader class can be
        /// read without an instance.
        /// </summary>
        public override EBootloaderClasses SupportedBootloader { get { return SupportedBootloaderStatic; } }

        public static EBootloaderClasses SupportedBootloaderStatic { get { return EBootloaderClasses.FASTLIN_BOOTROM; } }

        /// <summary>
        /// Applies this box's current read and write timeouts to the port and switches the port to
        /// LIN master if needed.
        /// </summary>
        public override SCommunicationError InitSerialInterface()
        {
            return InitSerialInterface(this, Serial, ReadTimeout, WriteTimeout);
        }

        /// <summary>
        /// Empties both buffers and sets 20000 baud and the given timeouts before checking the port
        /// mode. The buffers are therefore cleared and the timeouts applied even when the port is
        /// already in shared LIN mode and the method returns early.
        /// </summary>
        private static SCommunicationError InitSerialInterface(ControlBox oControlBox, IPortWrapper oSerialPort, int iReadTimeout = C_MIN_LIN_TIMEOUT, int iWriteTimeout = C_MIN_LIN_TIMEOUT)
        {
            try
            {
                oSerialPort.DiscardOutBuffer();
                oSerialPort.DiscardInBuffer();
                oSerialPort.BaudRate = 20000;
                oSerialPort.ReadTimeout = iReadTimeout;
                oSerialPort.WriteTimeout = iWriteTimeout;

                if (oSerialPort.ActivePortMode == EPortMode.SHARED_LIN_MCD)
                {
                    return new SCommunicationError(ECommunicationError.OK);
                }

                // A port that does not implement ISharedPortWrapperLIN throws an
                // InvalidCastException here, which the catch turns into UNKNOWN_ERROR. If the
                // switch to LIN master fails, the method returns DEVICE_BUSY and leaves the port
                // mode unchanged.
                if (((ISharedPortWrapperLIN)oSerialPort).SwitchMode(ELINType.LIN_Master).IsError)
                {
                    return new SCommunicationError(ECommunicationError.DEVICE_BUSY);
                }

                // The mode is recorded only after a successful switch, so the next call takes the
                // early return.
                oSerialPort.ActivePortMode = EPortMode.SHARED_LIN_MCD;
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessageStatic("InitSerialInterface()", EDebugLevel.CRITICAL, oSerialPort, e);
                return new SCommunicationError(ECommunicationError.UNKNOWN_ERROR, e);
            }
            return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>
        /// Reads one complete 8-byte LIN frame from the node's receive ID. It makes
        /// iTransferRetriesRawPacket + 1 attempts, and only a frame of exactly 8 bytes ends the
        /// loop.
        /// </summary>
        internal override SCommunicationError ReadRawXCPPacket(out byte[] aPacketToReceiveBuf)
        {
            List<byte> aPacketToReceiveList = new List<byte>();
            int iBytesReceived = 0;
            bool bTimeout = true;
            int iBytesToReceive = 8;
            aPacketToReceiveBuf = new byte[0];

            try
            {
                for (int i = 0; i <= this.iTransferRetriesRawPacket; i++)
                {
                    byte[] aHeaderBuf = new byte[iBytesToReceive];

                    ShowAndLogDebugMessage("ReadRawXCPPacket(): BytesToRead: " + Serial.BytesToRead, EDebugLevel.VERBOSE);

                    // Only logged; the read goes ahead even when more bytes are pending than the
                    // buffer can hold.
                    if (Serial.BytesToRead > Serial.ReadBufferSize)
                    {
                        ShowAndLogDebugMessage(">>>>  ReadRawXCPPacket() BUFFER EXCEEDED!!! Max: " + Serial.ReadBufferSize, EDebugLevel.WARNING);
                    }
                    // The PPP receive ID is used when the node is reached unicast while a
                    // container is attached but paused (see TransferRawPacketInternal).
                    if (PPPOnMulticast)
                    {
                        iBytesReceived = Serial.Read(ControlboxVersionInfo.ReceiveAddressPPPMulticast, out aHeaderBuf, 0, iBytesToReceive);
                    }
                    else
                    {
                        iBytesReceived = Serial.Read(ControlboxVersionInfo.ReceiveAddress, out aHeaderBuf, 0, iBytesToReceive);
                    }

                    // A short read is logged and dropped. The buffer is not cleared between
                    // attempts, so the next attempt reads whatever follows on the port.
                    if (iBytesReceived == iBytesToReceive)
                    {
                        aPacketToReceiveBuf = aHeaderBuf;
                        bTimeout = false;
                        break;
                    }
                    else
                        ShowAndLogDebugMessage("ReadRawXCPPacket(): iBytesReceived <> iBytesToReceive: ToRecieve: " + iBytesToReceive + " / Received: " + iBytesReceived, EDebugLevel.VERBOSE);
                }
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessage("ReadRawXCPPacket()", EDebugLevel.CRITICAL, e);
                return new SCommunicationError(ECommunicationError.UNKNOWN_ERROR, e);
            }

            // A timeout is reported only after every attempt returned fewer than 8 bytes. An
            // exception returns UNKNOWN_ERROR earlier and never reaches this check.
            if (bTimeout)
            {
                ShowAndLogDebugMessage("ReadRawXCPPacket(): TIMEOUT", EDebugLevel.ERROR);
                return new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
            }

            // On success the count is always 8, the LIN frame length.
            return new SCommunicationError(ECommunicationError.OK, aPacketToReceiveBuf.Length);
        }

        /// <summary>
        /// Data transfer to the control box for data words up to 8 bytes. Check that read parameters would not overwrite the return value, but this would indicate a serial interface error by itself.
        /// </summary>
        /// <param name="aDataToSend">        Byte array with data to send.</param>
        /// <param name="aDataToReceive">     Byte array to receive data.</param>
        /// <param name="iDataBytesToReceive">Number of bytes to receive.</param>
        /// <param name="iDataBytesToSend">   Number of bytes to send.</param>
        /// <returns>SCommunicationError.ErrorCode returns Number of bytes written</returns>
        internal override SCommunicationError TransferData(byte[] aDataToSend, int iDataBytesToSend, out byte[] aDataToReceive, int iDataBytesToReceive, int intBurstCount)
        {
            // Wraps TransferRawPacket with size checks, retries and result rules. An error packet
            // is retried only when TransferRetriesDataOnErrorReturn is set. Any other reply counts
            // as valid only when the raw layer reports 8 bytes; the reported count then becomes
            // the requested length. Example: asking for 4 bytes with an 8-byte reply copies the
            // first 4 and returns OK with 4.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            byte[] tempaDataToSend;
            byte[] tempaPacketToReceive;
            int iBytesWritten = 0;
            bool bErrorReceived = false;
            bool bReceivedDataIsWrong = false;
            int i;
            int tempiBytesToReceive;
            SPacketInfo tempPacketInfo = new SPacketInfo(DeviceClassType);

            // The output buffer is allocated before validation, so callers get a zeroed buffer of
            // the requested size even when a parameter check fails.
            aDataToReceive = new byte[iDataBytesToReceive];

            // Both counts must lie in 0 to 8, because a LIN frame carries at most 8 data bytes.
            // Example: 9 bytes to send returns INVALID_PARAMETER_VALUE.
            if ((iDataBytesToSend < 0 | iDataBytesToSend > 8))
            {
                return new SCommunicationError(ECommunicationError.INVALID_PARAMETER_VALUE);
            }
            else if (iDataBytesToReceive < 0 | iDataBytesToReceive > 8)
            {
                return new SCommunicationError(ECommunicationError.INVALID_PARAMETER_VALUE);
            }
            else if ((ControlboxVersionInfo.SendAddress == null || ControlboxVersionInfo.SendAddress.Length != 1))
            {
                return new SCommunicationError(ECommunicationError.NULL_REFERENCE);
            }
            else if ((ControlboxVersionInfo.ReceiveAddress == null || ControlboxVersionInfo.ReceiveAddress.Length != 1))
            {
                return new SCommunicationError(ECommunicationError.NULL_REFERENCE);
            }

            // A receive count of 0 marks a command that gets no reply. The raw layer then
            // allocates an empty receive buffer itself.
            if (iDataBytesToReceive <= 0)// SBrick has no return values
            {
                tempiBytesToReceive = 0;
                tempaPacketToReceive = null;
            }
            else
            {
                tempiBytesToReceive = iDataBytesToReceive;
                tempaPacketToReceive = new byte[tempiBytesToReceive];
            }
            tempaDataToSend = new byte[iDataBytesToSend];

            // CopyTo copies the whole source array, so aDataToSend may not be longer than
            // iDataBytesToSend or CopyTo throws. A shorter array is padded with zeros. Example: 3
            // bytes with iDataBytesToSend 8 sends the 3 bytes followed by 5 zeros.
            aDataToSend.CopyTo(tempaDataToSend, 0);

            // only block calling thread for a little while
            if (RaiseDoEvents)
            {
                // The UI gets one update per call, before the first attempt, not one per retry.
                GarroVik.Communication.Communication.GUIUpdate();
            }

            // Makes TransferRetriesData + 1 attempts. With the constructor's value of 0 this is a
            // single attempt.
            for (i = 0; i <= this.TransferRetriesData; i++)
            {
                // The hex dump of the outgoing bytes is built only when there is something to
                // send.
                if (iDataBytesToSend > 0)
                {
                    string sDump = "";
                    for (int j = 0; j < tempaDataToSend.Length; j++)
                    {
                        sDump += string.Format("{0:X2}", tempaDataToSend[j]) + " ";
                    }
                    ShowAndLogDebugMessage("TransferData(): SEND, send " + string.Format("{0:X2}", tempaDataToSend[0]) + ", dump: " + sDump + ".", EDebugLevel.RAW_DEVICE);
                }
                iRetVal = TransferRawPacket(tempaDataToSend, tempaDataToSend.Length, out tempaPacketToReceive, tempiBytesToReceive);
                iBytesWritten = iRetVal.AffectedDataBytesOrElements;
                // The packet info is reset on each attempt, so later checks see only the last
                // reply.
                tempPacketInfo = iRetVal.HasInternalPacketInfo ? iRetVal.InternalPacketInfo : new SPacketInfo(EDeviceClasses.None);

                // A command without reply returns the first raw result as it is, without retrying
                // even on error.
                if (tempiBytesToReceive == 0)// SPack has no return values
                {
                    return iRetVal;
                }
                else if (tempPacketInfo.PacketType == EPacketType.ERROR_MESSAGE)
                {
                    // An access-denied reply is still treated as an error; only its warning is
                    // suppressed.
                    if ((EXCPErrorPacketCode)tempPacketInfo.ErrorCode != EXCPErrorPacketCode.ERR_MEM_ACCESS_DENIED)// do not spam log with warnings when write operation was not successful because memory is not (yet) writeable
                    {
                        ShowAndLogDebugMessage("TransferData(): Error packet received: " + tempPacketInfo.ToString(), EDebugLevel.WARNING);
                    }
                    bErrorReceived = true;
                    // With TransferRetriesDataOnErrorReturn the next attempt starts. Otherwise the
                    // loop stops, and the XCP error is reported after the loop.
                    if(this.TransferRetriesDataOnErrorReturn)
                    {
                        continue;
                    }
                    else
                    {
                        /* Can't retry and data is not valid */
                        break;
                    }
                }
                else
                {
                    bErrorReceived = false;
                    // The raw layer reports the full frame length, so exactly 8 means a complete
                    // frame. The count is then cut to what the caller asked for, so the copy below
                    // takes only the requested bytes.
                    if (iBytesWritten == 8)//LIN-Transfer is a 8 byte packet, maybe to small. Check return to avoid subsequent retries
                    {
                        bReceivedDataIsWrong = false;
                        iBytesWritten = iDataBytesToReceive;
                    }
                    else
                    {
                        bReceivedDataIsWrong = true;
                        ShowAndLogDebugMessage("TransferData(): Invalid number of bytes received. Expected " + iDataBytesToReceive + ", received " + iBytesWritten +", dump", EDebugLevel.RAW_DEVICE, tempaPacketToReceive);
                    }

                }

                // Only logs the retry; the decision to retry is made by the condition below.
                if (i < this.iTransferRetriesData)
                {
                    ShowAndLogDebugMessage("TransferData(): Retry " + (i + 1).ToString(), EDebugLevel.VERBOSE);
                }

                // Only a complete, non-error frame is copied out and ends the loop. A wrong length
                // leads to the next attempt.
                if (!bReceivedDataIsWrong)
                {
                    /* Received data is okay, copy and exit */
                    Array.Copy(tempaPacketToReceive, 0, aDataToReceive, 0, iBytesWritten);
                    break;
                }
            }

            // Results are checked in a fixed order: a raw-layer error first, then an XCP error
            // packet, then a bad length, and otherwise OK with the requested byte count.
            if (iRetVal.IsError)
            {
                return iRetVal;
            }
            else if (bErrorReceived)
            {
                return new SCommunicationError(ECommunicationError.XCP_ERROR_RETURNED, new SCommunicationError.SErrorSpecifier<EXCPErrorPacketCode>((EXCPErrorPacketCode)tempPacketInfo.ErrorCode), tempPacketInfo);
            }
            else if (bReceivedDataIsWrong)
            {
                return new SCommunicationError(ECommunicationError.INVALID_SERIAL_IF_RESPONSE, tempPacketInfo);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.OK, iBytesWritten);
            }
        }

        /// <summary>
        /// Sends one raw frame and gets the reply. With an active, unpaused container the frame
        /// goes through the container first. Unicast is used when there is no container, when it is
        /// paused, or when the container result fails and UnicastRetryOnFail is set. Unicast writes
        /// to the send ID, reads one 8-byte frame and sorts it into success, error or data packet,
        /// retrying on timeout or a wrong length.
        /// </summary>
        private SCommunicationError TransferRawPacketInternal(byte[] aPacketToSend, int iBytesToSend, out byte[] aPacketToReceive, int iBytesToReceive)
        {
            SCommunicationError errorTransferCreatedReturnObject = new SCommunicationError(ECommunicationError.OK);
            SPacketInfo sPacketInfo = new SPacketInfo(DeviceClassType);

            aPacketToReceive = new byte[iBytesToReceive];
            // Recomputed on every call, so a pause set by a caller is picked up by the very next
            // transfer.
            PPPOnMulticast = Container != null && PauseMulticastCommunication;

            if (Container != null && !PauseMulticastCommunication)
            {
                // The container handles the exchange for this node; its send result decides
                // whether the fetched reply is used.
                errorTransferCreatedReturnObject = Container.SendTransferRawPacket(this, aPacketToSend, iBytesToSend, iBytesToReceive);
                ShowAndLogDebugMessage("Multicast TransferRawPacket: SendTransferRawPacket() " + errorTransferCreatedReturnObject.ToFullString(), EDebugLevel.INFORMATION);
                try
                {
                    // Fetching the result runs even when sending failed; the send error is then
                    // returned right after the fetch, without looking at the fetched reply.
                    var (tempUCB, sCom, aPacket, info) = Container.GetResultTransferRawPacket(this, iBytesToReceive);
                    if (errorTransferCreatedReturnObject.IsError) return errorTransferCreatedReturnObject;
                    ShowAndLogDebugMessage("Multicast TransferRawPacket: GetResultTransferRawPacket() " + sCom.ToFullString(), EDebugLevel.INFORMATION);
                    aPacketToReceive = aPacket;
                    sPacketInfo = info;
                    if (errorTransferCreatedReturnObject.IsError) return errorTransferCreatedReturnObject;
                    // A successful container result ends here. A failed one ends here too unless
                    // UnicastRetryOnFail allows falling through to unicast.
                    if (!sCom.IsError) return sCom;
                    if (!UnicastRetryOnFail) return sCom;
                }
                catch (Exception)
                {
                    // An exception while fetching the result is swallowed. Without a send error,
                    // execution continues with a unicast transfer.
                    if (errorTransferCreatedReturnObject.IsError) return errorTransferCreatedReturnObject;
                }

            }

            int iBytesRead = 0;
            int iBytesWritten = 0;
            bool bTimeout = false;
            bool bMalformedPacket = false;
            bool bErrorReceived = false;

            try
            {
                // Makes TransferRetriesRawPacket + 1 attempts. Each attempt resets the three
                // status flags, so only the last attempt's outcome is reported.
                for (int i = 0; i <= this.TransferRetriesRawPacket; i++)
                {
                    /* Ensure that buffers are empty. This should be normally the case if it previously succeeded and no
                     unexpected packet was send by the device. Discarding the buffers here is to be save for the next run. */
                    if (!DontClearBuffer)
                    {
                        // Discarding before each attempt drops late replies from an earlier
                        // attempt, so the next read cannot mistake them for the new answer.
                        Serial.DiscardInBuffer();
                        Serial.DiscardOutBuffer();
                    }

                    /* Reset status for current run */
                    bTimeout = false;
                    bMalformedPacket = false;
                    bErrorReceived = false;


                    Stopwatch stopWatch = new Stopwatch();
                    // With nothing to send no write happens, and iBytesWritten keeps its previous
                    // value (0 on the first attempt), so the read still runs. This supports
                    // read-only polls.
                    if (iBytesToSend > 0)
                    {
                        stopWatch.Start();
                        if (PPPOnMulticast)
                        {
                            iBytesWritten = Serial.Write(ControlboxVersionInfo.SendAddressPPPMulticast, aPacketToSend, 0, iBytesToSend);
                        }
                        else
                        {
                            iBytesWritten = Serial.Write(ControlboxVersionInfo.SendAddress, aPacketToSend, 0, iBytesToSend);
                        }
                        stopWatch.Stop();
                        ShowAndLogDebugMessage("Write: " + stopWatch.ElapsedMilliseconds.ToString(), EDebugLevel.INFORMATION);
                    }
                    // A negative write count means the write failed; the next attempt starts
                    // without reading.
                    if (iBytesWritten >= 0)
                    {
                        if (iBytesToReceive > 0)
                        {
                            stopWatch.Restart();
                            // The read result replaces the earlier status. A read error on the
                            // last attempt therefore wins in the final checks.
                            errorTransferCreatedReturnObject = ReadRawXCPPacket(out aPacketToReceive);
                            iBytesRead = errorTransferCreatedReturnObject.AffectedDataBytesOrElements;
                            stopWatch.Stop();
                            ShowAndLogDebugMessage("Read: " + stopWatch.ElapsedMilliseconds.ToString(), EDebugLevel.INFORMATION);

                            if (iBytesRead > 0)
                            {
                                EXCPErrorPacketCode eErrorCode = EXCPErrorPacketCode.ERR_CMD_SYNCH;
                                byte[] aErrorCodePacketRaw = new byte[0];

                                // Success and error replies end the loop at once, whatever their
                                // length, because they are recognized from their content.
                                if (CheckSuccessMessage(aPacketToReceive, EXCPStyle.LIN, out aErrorCodePacketRaw))
                                {
                                    ShowAndLogDebugMessage("TransferRawPacket(): Success-Packet received", EDebugLevel.VERBOSE);
                                    sPacketInfo.PacketType = EPacketType.SUCCESS_MESSAGE;
                                    sPacketInfo.RawDataPacket = aPacketToReceive;
                                    sPacketInfo.ErrorCodeDataPacket = aErrorCodePacketRaw;
                                    sPacketInfo.DateTimeString = DateTime.Now.ToString();
                                    break;
                                }
                                if (CheckDataErrorMessage(aPacketToReceive, EXCPStyle.LIN, out eErrorCode, out aErrorCodePacketRaw))
                                {
                                    ShowAndLogDebugMessage("TransferRawPacket(): Error-Packet: " + eErrorCode.ToString() + " as answer for: " + BitConverter.ToString(aPacketToSend), EDebugLevel.WARNING);
                                    sPacketInfo.PacketType = EPacketType.ERROR_MESSAGE;
                                    sPacketInfo.ErrorCode = eErrorCode;
                                    sPacketInfo.ErrorCodeDataPacket = aErrorCodePacketRaw;
                                    sPacketInfo.RawDataPacket = aPacketToReceive;
                                    sPacketInfo.DateTimeString = DateTime.Now.ToString();
                                    bErrorReceived = true;
                                    break;

                                }
                                else
                                {
                                    sPacketInfo.PacketType = EPacketType.DATA_PACKET;
                                    sPacketInfo.ErrorCodeDataPacket = new byte[0];
                                    sPacketInfo.RawDataPacket = aPacketToReceive;
                                    sPacketInfo.DateTimeString = DateTime.Now.ToString();
                                    // ReadRawXCPPacket reports 8 on success, so a plain data
                                    // packet passes only when 8 bytes were requested. Any other
                                    // request length marks it malformed and starts the next
                                    // attempt.
                                    if (iBytesRead == iBytesToReceive)
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        bMalformedPacket = true;
                                        continue;
                                    }
                                }
                            }
                            else
                            {
                                // Zero bytes read counts as a timeout, and the next attempt
                                // starts.
                                bTimeout = true;
                                if (iBytesToReceive > 0)
                                {
                                    ShowAndLogDebugMessage("TransferRawPacket(): Receive-timeout of " + this.iTimeoutRead + "ms exceeded.", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.ERROR);
                                }
                                continue;
                            }
                        }
                        else
                        {
                            // SBrick has no return values
                            iBytesRead = 0;
                            // With nothing to receive the exchange is complete once the write
                            // succeeded.
                            break;
                        }
                    }
                    else
                    {
                        // Logs the failed write count and starts the next attempt.
                        ShowAndLogDebugMessage("TransferRawPacket(): Write: " + iBytesWritten, EDebugLevel.VERBOSE);
                        continue;
                    }
                }

                // Final order of checks: a stored error result, then an XCP error packet, then a
                // timeout, a malformed packet, a failed write, and otherwise OK with the bytes
                // read.
                if (errorTransferCreatedReturnObject.IsError)
                {
                    return errorTransferCreatedReturnObject;
                }
                else if (bErrorReceived)
                {
                    return new SCommunicationError(ECommunicationError.XCP_ERROR_RETURNED, new SCommunicationError.SErrorSpecifier<EXCPErrorPacketCode>((EXCPErrorPacketCode)sPacketInfo.ErrorCode), sPacketInfo);
                }
                else if (bTimeout)
                {
                    return new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT, sPacketInfo);
                }
                else if (bMalformedPacket)
                {
                    return new SCommunicationError(ECommunicationError.INVALID_SERIAL_IF_RESPONSE, errorTransferCreatedReturnObject.AffectedDataBytesOrElements, sPacketInfo);
                }
                else if (iBytesWritten < 0)
                {
                    return new SCommunicationError(ECommunicationError.WRITE_FAULT, sPacketInfo);
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.OK, iBytesRead);
                }
            }
            catch (Exception e)
            {
                // Any exception during the unicast exchange becomes UNKNOWN_ERROR.
                ShowAndLogDebugMessage("TransferRawPacket()", EDebugLevel.CRITICAL, e);
                return new SCommunicationError(ECommunicationError.UNKNOWN_ERROR, e);
            }
        }

        /// <summary>
        /// Returns true when this package makes the written total cross a 128-byte block boundary
        /// and the remainder past the boundary is within one package of CTO − 2. Example: 130
        /// written, 6-byte package, CTO 8: 136 % 128 = 8, and 8 − 6 = 2, which lies in 1 to 6, so
        /// true. With 120 written the total 126 is not above 128, so false.
        /// </summary>
        protected override bool XCPCheckDownloadTiming(int iBytesWritten, int iPackageSize)
        {
            int iBytesWritten128 = (iBytesWritten + iPackageSize) % 128;
            int iNextBytesToTransfer = iBytesWritten128 - (SConnectInfo.MaxCommandTransferObjectSize - 2);
            if (((iBytesWritten + iPackageSize) > 128) && (iNextBytesToTransfer > 0) && (iNextBytesToTransfer <= iPackageSize))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Each call doubles one timeout, so repeated calls grow it geometrically: 21, 42, 84 ms.
        /// true doubles the read timeout, false the write timeout.
        /// </summary>
        protected override void XCPSetDownloadTiming(bool bReadTimeout)
        {
            // slow down SBrick
            if (bReadTimeout == true)
            {
                ReadTimeout = ReadTimeout * 2;
            }
            else
            {
                WriteTimeout = WriteTimeout * 2;
            }
        }

        /// <summary>
        /// The instance version uses this box's port as it is. It does not initialize the port or
        /// save its settings, unlike the static overload.
        /// </summary>
        public SCommunicationError Search4Slaves(out List<byte[]> lbSlaveList, out EMultiDeviceErrors oDeviceDetectionError)
        {
            return Search4SlavesInternal(out lbSlaveList, Serial, out oDeviceDetectionError, out _);
        }

        /// <summary>
        /// Saves every port setting the search may change, switches the port to LIN master at 20000
        /// baud and restores everything in finally, so the caller's port configuration survives the
        /// scan.
        /// </summary>
        static public SCommunicationError Search4Slaves(out List<byte[]> lbSlaveList, IPortWrapper oSerial, out EMultiDeviceErrors oDeviceDetectionError, out bool bSupportXCPBroadcast)
        {
            oDeviceDetectionError = EMultiDeviceErrors.NONE;
            bSupportXCPBroadcast = false;
            lbSlaveList = new List<byte[]>();

            bool bDtrEnable = oSerial.DtrEnable;
            int iBaudRate = oSerial.BaudRate;
            Parity sParity = oSerial.Parity;
            int iDataBits = oSerial.DataBits;
            StopBits eStopBits = oSerial.StopBits;
            int iReadTimeout = oSerial.ReadTimeout;
            int iWriteTimeout = oSerial.WriteTimeout;
            var eMode = oSerial.ActivePortMode;
            try
            {
                // A throwaway ControlBox is enough here, because only the port and the default
                // timeouts are used.
                SCommunicationError iRetVal = InitSerialInterface(new ControlBox(), oSerial);

                if (iRetVal.IsError) return iRetVal;

                return Search4SlavesInternal(out lbSlaveList, oSerial, out oDeviceDetectionError, out bSupportXCPBroadcast);
            }
            finally
            {
                oSerial.DtrEnable = bDtrEnable;
                oSerial.BaudRate = iBaudRate;
                oSerial.Parity = sParity;
                oSerial.DataBits = iDataBits;
                oSerial.StopBits = eStopBits;
                oSerial.ReadTimeout = iReadTimeout;
                oSerial.WriteTimeout = iWriteTimeout;
                oSerial.ActivePortMode = eMode;
            }
        }

        /// <summary>
        /// Search for slaves on the LIN Bus.
        /// </summary>
        /// <param name="lbSlaveList">                      Out.</param>
        /// <param name="oSerial">                          The serial.</param>
        /// <param name="oDeviceDetectionError">            Out.</param>
        /// <param name="bSupportXCPBroadcast">             Out.</param>
        static private SCommunicationError Search4SlavesInternal(out List<byte[]> lbSlaveList, IPortWrapper oSerial, out EMultiDeviceErrors oDeviceDetectionError, out bool bSupportXCPBroadcast, bool recursive = false)
        {
            // Pings service addresses 0 up to the node limit and records each node that answers
            // with ACK as [address, 4 hash bytes]. It then looks for one unassigned node, gives it
            // the lowest free address and records it the same way. A bus collision aborts the scan
            // with a duplicate-address error. On success the result carries the number of nodes
            // found.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            oDeviceDetectionError = EMultiDeviceErrors.NONE;
            bSupportXCPBroadcast = false;
            int iBytesWritten = 0;
            int iLastReadTimeout = 0;
            int iLastWriteTimeout = 0;
            byte[] aHeaderBuf = new byte[0];
            List<byte> lSlavesInArray = new List<byte>();

            lbSlaveList = new List<byte[]>();

            // Broadcast support starts true except for the tunnel wrapper type. It is cleared by a
            // collision or by any node without the multicast flag.
            bSupportXCPBroadcast = !(oSerial is LOGIClink_TunnelWrapper);
            if (!(oSerial is ISharedPortWrapperLIN))
            {
                bSupportXCPBroadcast = false;
                return new SCommunicationError(ECommunicationError.MCD_LLD_WRONG_INTERFACE_OR_XCP_SHARED);
            }

            GarroVik.Communication.Communication.UpdateCommInfo(GarroVik.Communication.Communication.ECommInfoUpdate.DEVICE_DETECTION, "XCP LIN SLAVE", "");

            ISharedPortWrapperLIN oSerialLIN = (ISharedPortWrapperLIN)oSerial;
            try
            {
                // The previous timeouts are restored in the outer finally, whichever way the
                // method ends.
                iLastReadTimeout = oSerialLIN.ReadTimeout;
                iLastWriteTimeout = oSerialLIN.WriteTimeout;
                oSerialLIN.ReadTimeout = C_SERVICE_TIMEOUT;
                oSerialLIN.WriteTimeout = C_SERVICE_TIMEOUT;
                iRetVal = oSerialLIN.StartLINCommunication();

                // Search for DMS Modules
                if (!iRetVal.IsError)
                {
                    ShowAndLogDebugMessageStatic("Search For DMSs Slaves", EDebugLevel.INFORMATION, oSerial);
                    // Scans 8 addresses by default. A global MaxExpectedNodes other than −1
                    // replaces the limit, for example 3 scans addresses 0 to 2.
                    int iMaxCount = 8;
                    if (GarroVik.Communication.Communication.MaxExpectedNodes != -1) iMaxCount = GarroVik.Communication.Communication.MaxExpectedNodes;

                    for (int iAddress = 0; iAddress < iMaxCount; iAddress++)
                    {
                        iBytesWritten = oSerialLIN.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { (byte)iAddress, C_SERVICE_CMD_PING }, 0, 2);

                        if (iBytesWritten >= 0)
                        {
                            // The ping answer is read as 7 bytes so that byte 6, the extension
                            // flags, is included.
                            oSerialLIN.Read(C_PID_SERVICE_DEVICE_REQUEST, out aHeaderBuf, 0, 7);

                            // Two nodes answering on one address collide on the bus. This is
                            // reported as a duplicate node address, and the scan stops.
                            if (oSerialLIN.BusCollisionDetected)
                            {
                                GarroVik.Communication.Communication.UpdateCommInfo(GarroVik.Communication.Communication.ECommInfoUpdate.BUS_COLLISION, "XCP LIN", "");
                                oDeviceDetectionError = EMultiDeviceErrors.DUPLICATE_NODE_ADDRESS_ERROR;
                                iRetVal = new SCommunicationError(ECommunicationError.BUS_COLLISION);
                                bSupportXCPBroadcast = false;
                                break;
                            }
                            else if (aHeaderBuf.Length > 1 && aHeaderBuf[0] == iAddress && aHeaderBuf[1] == C_SERVICE_ACK)
                            {
                                // Slave entry layout: byte 0 is the node address, bytes 1 to 4 are
                                // the unique ID hash copied from answer bytes 2 to 5.
                                byte[] aDMSInfo = new byte[5];

                                // A single node without multicast support turns broadcast off for
                                // the whole bus.
                                if ((aHeaderBuf[6] & (byte)EServicProtoPingExtensions.isMulticastSupported) == 0)
                                {
                                    bSupportXCPBroadcast = false;
                                }
                                aDMSInfo[0] = (byte)iAddress;
                                lSlavesInArray.Add(aDMSInfo[0]);
                                Array.Copy(aHeaderBuf, 2, aDMSInfo, 1, 4); // get UniqueIDHash
                                lbSlaveList.Add(aDMSInfo);
                                // Each answering node resets the adapter's wake-up timer, which
                                // keeps the bus awake during a long scan.
                                oSerialLIN.ResetWakeUpTime();
                            }
                        }
                    }

                    // look for unassigned nodes (such as newly connected dmd500 in normal mode or dmds which have not been assigned an address yet)
                    if (!iRetVal.IsError)
                    {
                        // Only one unassigned node is handled per scan; more than one answering
                        // together shows up as a collision.
                        iBytesWritten = oSerialLIN.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { C_SERVICE_UNASSIGNED_NODE_ID, C_SERVICE_CMD_PING }, 0, 2);

                        if (iBytesWritten >= 0)
                        {
                            oSerialLIN.Read(C_PID_SERVICE_DEVICE_REQUEST, out aHeaderBuf, 0, 6);

                            // A collision here sets the error but does not end this block, so the
                            // ACK check below still runs on the same answer.
                            if (oSerialLIN.BusCollisionDetected)
                            {
                                GarroVik.Communication.Communication.UpdateCommInfo(GarroVik.Communication.Communication.ECommInfoUpdate.BUS_COLLISION, "XCP LIN", "");
                                oDeviceDetectionError = EMultiDeviceErrors.DUPLICATE_NODE_ADDRESS_ERROR;
                                iRetVal = new SCommunicationError(ECommunicationError.BUS_COLLISION);
                                bSupportXCPBroadcast = false;
                            }
                            if (aHeaderBuf.Length > 1 && aHeaderBuf[0] == C_SERVICE_UNASSIGNED_NODE_ID && aHeaderBuf[1] == C_SERVICE_ACK)
                            {
                                byte bTempAddress = 0;
                                // Takes the lowest address not yet in use. Example: nodes found at
                                // 0, 1 and 3 give the new node address 2. If nothing was found it
                                // gets 0.
                                for (byte b = 0x0; b < C_SERVICE_UNASSIGNED_NODE_ID; b++)
                                {
                                    if (!lSlavesInArray.Contains(b))
                                    {
                                        bTempAddress = b;
                                        break;
                                    }
                                }

                                // The request still goes to the unassigned ID; the new address
                                // travels as the third byte.
                                iBytesWritten = oSerialLIN.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { C_SERVICE_UNASSIGNED_NODE_ID, C_SERVICE_CMD_REASSIGNED, bTempAddress }, 0, 3);
                                if (iBytesWritten >= 0)
                                {
                                    iBytesWritten = oSerialLIN.Read(C_PID_SERVICE_DEVICE_REQUEST, out aHeaderBuf, 0, 6);

                                    if (iBytesWritten >= 0)
                                    {
                                        // The answer still comes from the unassigned ID. A missing
                                        // ACK is treated as a collision, because more than one
                                        // unassigned node may have answered.
                                        if (aHeaderBuf[0] == C_SERVICE_UNASSIGNED_NODE_ID && aHeaderBuf[1] == C_SERVICE_ACK)
                                        {
                                            byte[] aDMSInfo = new byte[5];
                                            aDMSInfo[0] = bTempAddress;
                                            lSlavesInArray.Add(aDMSInfo[0]);
                                            Array.Copy(aHeaderBuf, 2, aDMSInfo, 1, 4); // get UniqueIDHash
                                            lbSlaveList.Add(aDMSInfo);
                                            oSerialLIN.ResetWakeUpTime();
                                        }
                                        else
                                        {
                                            GarroVik.Communication.Communication.UpdateCommInfo(GarroVik.Communication.Communication.ECommInfoUpdate.BUS_COLLISION, "XCP LIN", "");
                                            oDeviceDetectionError = EMultiDeviceErrors.DUPLICATE_NODE_ADDRESS_ERROR;
                                            iRetVal = new SCommunicationError(ECommunicationError.BUS_COLLISION);
                                            bSupportXCPBroadcast = false;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                // On success the write count is reused to carry the number of nodes found. A
                // negative count from the last write or read becomes DEVICE_NOT_RESPONDING.
                if (!iRetVal.IsError)
                {
                    if (iBytesWritten >= 0)
                    {
                        iBytesWritten = lbSlaveList.Count;
                    }
                    else
                    {
                        iRetVal = new SCommunicationError(ECommunicationError.DEVICE_NOT_RESPONDING);
                    }
                }
                // On an error with the direct-mode port wrapper type, the port is closed fast,
                // reopened and set back to LIN master, and the whole scan runs once more. The
                // recursive flag limits this to a single repeat.
                if ((iRetVal.IsError) && oSerialLIN.GetType() == typeof(BabyLINII_DirectMode_PortWrapper))
                {
                    if (oSerialLIN.IsOpen)
                    {
                        ((BabyLINII_DirectMode_PortWrapper)oSerialLIN).CloseFast();
                        oSerialLIN.Open();
                        // the reopened adapter is in no mode: back to LIN master, as the search began
                        InitSerialInterface(new ControlBox(), oSerial);
                    }
                    if (recursive) return iRetVal;
                    return Search4SlavesInternal(out lbSlaveList, oSerial, out oDeviceDetectionError, out bSupportXCPBroadcast, true);
                }
                else if (iRetVal.IsError)
                {
                    // Other adapters are closed and reopened so that the port works again after
                    // the search, and the error is returned without a repeat.
                    if (oSerialLIN.IsOpen)
                    {
                        oSerialLIN.Close(); // Close and reopen mcd3 port to ensure it works after search command!
                        oSerialLIN.Open();
                    }
                    return iRetVal;
                }

                return new SCommunicationError(ECommunicationError.OK, iBytesWritten);
            }
            finally
            {
                // Restores only the read and write timeouts; LIN communication started above stays
                // active.
                oSerialLIN.ReadTimeout = iLastReadTimeout;
                oSerialLIN.WriteTimeout = iLastWriteTimeout;
            }
        }

        /// <summary>
        /// In multicast only the container's master device performs the unlock, through the
        /// container, and every other member returns OK at once. Without a container the node runs
        /// its own seed/key exchange.
        /// </summary>
        internal override SCommunicationError UnlockProtectedRessource(ERESOURCE ERessourceToUnlock)
        {
            if (MulticastActive)
            {
                if (Container.IsMasterDevice(this))
                {
                    return Container.Unlock(ERessourceToUnlock);
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.OK);
                }
            }
            else
            {
                return XCPUnlockProtectedRessource(ERessourceToUnlock, SEED_PATTERN, ESeedType.DYNAMIC_MOTION_SYSTEM);
            }
        }
        /// <summary>
        /// Always runs the direct seed/key unlock, skipping the multicast check in
        /// UnlockProtectedRessource.
        /// </summary>
        public SCommunicationError ExecuteUnlockResource(ERESOURCE ERessourceToUnlock) => XCPUnlockProtectedRessource(ERessourceToUnlock, SEED_PATTERN, ESeedType.DYNAMIC_MOTION_SYSTEM);

        /// <summary>
        /// Every data location maps to the CalibrationAndPaging resource. In multicast the master
        /// triggers the container unlock and this method then returns OK; non-masters return OK
        /// without any exchange.
        /// </summary>
        internal override SCommunicationError UnlockProtectedRessourceDataLocation(EDataLocation EDataLocation)
        {
            if (MulticastActive)
            {
                if (Container.IsMasterDevice(this))
                {
                    UnlockProtectedRessource(ERESOURCE.CalibrationAndPaging);
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.OK);
                }
            }
            else
            {
                return XCPUnlockProtectedRessource(ERESOURCE.CalibrationAndPaging, SEED_PATTERN, ESeedType.DYNAMIC_MOTION_SYSTEM);
            }

            return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>
        /// Pauses multicast for the seed/key exchange, so the key goes unicast over the PPP IDs to
        /// this node alone. The previous pause state is restored even when the base throws.
        /// </summary>
        internal override SCommunicationError XCPUnlock(byte[] aKey, out ERESOURCE EResourceProtectionStatus)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);

            bool bTempPauseMulticastCommunication = PauseMulticastCommunication;
            try
            {
                PauseMulticastCommunication = true;
                iRetVal = base.XCPUnlock(aKey, out EResourceProtectionStatus);
            }
            finally
            {
                PauseMulticastCommunication = bTempPauseMulticastCommunication;
            }

            return iRetVal;
        }

        internal override SCommunicationError XCPSetMTA(EAddressExtension eAddressExtension, long lAddress)
        {
            return base.XCPSetMTA(eAddressExtension, lAddress);
        }

        /// <summary>
        /// UserCmdCommunicationTiming may by overwritten in case there is a need to adopt communication timing for UserCMD
        /// </summary>
        internal override void UserCmdCommunicationTiming()
        {
            // User-command exchanges get a fixed 100 ms read timeout, replacing the 21 ms default.
            ReadTimeout = 100;
        }

        protected override SCommunicationError BeginParameterDownloadFactory()
        {

            // Protocol 0.0 uses the older begin-factory-download command. Any newer version uses
            // the typed download, and from 1.2 on a multicast member first unlocks the factory
            // parameter location.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(0, 0)) > 0)
            {
                if (MulticastActive)
                {
                    if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(1, 2)) >= 0)
                    {
                        UnlockProtectedRessourceDataLocation(EDataLocation.FACTORY_PARAMETER);
                    }
                }

                iRetVal = BeginParameterDownloadInternal(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION);
            }
            else
            {
                iRetVal = BeginParameterDownloadBase(CMD_USER_COMMAND_BEGIN_FACTORY_PARAMETER_DOWNLOAD);
            }

            return iRetVal;
        }

        public override SCommunicationError SingleParameterCommit(EParameterTypes EParameterType)
        {
            EXCPCommitErrors oCommitError = EXCPCommitErrors.NONE;
            return SingleParameterCommit(EParameterType, out oCommitError);
        }
        /// <summary>
        /// Checks the type flags in order: GLOBAL returns NOT_IMPLEMENTED before anything is sent.
        /// FACTORY_OR_PRODUCTION commits the merged factory image. ADAPTIVE returns NOT_IMPLEMENTED
        /// even after a factory commit already ran. A value with none of the three flags is
        /// INVALID_PARAMETER_TYPE.
        /// </summary>
        public override SCommunicationError SingleParameterCommit(EParameterTypes EParameterType, out EXCPCommitErrors oCommitError)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            oCommitError = EXCPCommitErrors.NONE;

            if ((EParameterType & EParameterTypes.PARAMETER_GLOBAL) == EParameterTypes.PARAMETER_GLOBAL)
            {
                return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
            }
            if ((EParameterType & EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION) == EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION)
            {
                iRetVal = SingleParameterCommitFactoryInternal(out oCommitError);
                if (iRetVal.IsError)
                {//bugis8412 only number of affected bytes was reported as result
                    return iRetVal;
                }
            }
            if ((EParameterType & EParameterTypes.PARAMETER_ADAPTIVE) == EParameterTypes.PARAMETER_ADAPTIVE)
            {
                return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
            }

            if (((EParameterType & EParameterTypes.PARAMETER_GLOBAL) != EParameterTypes.PARAMETER_GLOBAL) &
                ((EParameterType & EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION) != EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION) &
                ((EParameterType & EParameterTypes.PARAMETER_ADAPTIVE) != EParameterTypes.PARAMETER_ADAPTIVE))
            {
                return new SCommunicationError(ECommunicationError.INVALID_PARAMETER_TYPE);
            }
            if (iRetVal.IsError)
            {
                return iRetVal;
            }
            return new SCommunicationError(ECommunicationError.OK);
        }

        protected override SCommunicationError ParameterCommitFactory(bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            // Clears DeviceUnlocked because the commit is followed by a reset. Newer protocols use
            // the typed commit. Protocol 0.0 uses the older command, waits 250 ms and then runs
            // the post hook itself.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            DeviceUnlocked = false;
            if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(0, 0)) > 0)
            {
                iRetVal = ParameterCommitInternal(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, bAvoidS0, out oCommitError);
            }
            else
            {
                iRetVal = ParameterCommitBase(CMD_USER_COMMAND_COMMIT_FACTORY_PARAMETERS, true, out oCommitError);

                if (iRetVal.IsError)
                {
                    return iRetVal;
                }

                Thread.Sleep(250);
                iRetVal = ParameterCommitSuccessPostHook(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, bAvoidS0, out oCommitError);
            }

            return iRetVal;
        }

        /// <summary>
        /// After COMMIT finished with no error, a reset of the DeviceController is needed.
        /// Check whether reset was verified by recognizing DeviceDisconnnect
        /// </summary>
        /// <returns></returns>
        private SCommunicationError ParameterCommitFinalize(EParameterTypes EParameterType, out EXCPCommitErrors oCommitError)
        {
            // Sends the two-byte commit command: the command byte followed by the image-type code
            // for the parameter type. Types other than the three listed return NOT_IMPLEMENTED
            // without sending anything.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            byte bCreatedImageType;             // value transferred to the DMS
            byte[] aData = new byte[2];         // Command + value
            oCommitError = EXCPCommitErrors.NONE;

            switch (EParameterType)
            {
                case EParameterTypes.PARAMETER_GLOBAL: bCreatedImageType = 0x80; break;      //C_AT_MERGED_IMAGE from XcpDmsProductionParameter.h
                case EParameterTypes.PARAMETER_ADAPTIVE: bCreatedImageType = 0x82; break;    //C_AT_ADAPTION_IMAGE from XcpDmsProductionParameter.h
                case EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION: bCreatedImageType = 0x81; break; //C_AT_FACTORY_IMAGE from XcpDmsProductionParameter.h
                default:
                    return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
            }

            aData[0] = CMD_USER_COMMAND_PARAMETER_COMMIT[0];
            aData[1] = bCreatedImageType;

            //Recieve EXCP-Commit
            return ParameterCommitBase(aData, EParameterType == EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, out oCommitError);
        }

        protected override SCommunicationError ParameterCommitSuccessPostHook(EParameterTypes EParameterType, bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            // Finalizing happens only for protocol versions above 1.0, for global or factory
            // commits, and when bAvoidS0 is false. Below 1.2 it first waits DISCONNECT_DELAY.
            // Example: 1.1 with a factory commit waits and then finalizes; 1.2 finalizes at once;
            // 1.0 returns OK without finalizing.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            oCommitError = EXCPCommitErrors.NONE;
            if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(1, 0)) > 0)
            {
                if (!bAvoidS0 && (EParameterType == EParameterTypes.PARAMETER_GLOBAL | EParameterType == EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION))
                {
                    if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(1, 2)) < 0)
                    {
                        Thread.Sleep(DISCONNECT_DELAY);
                    }
                    iRetVal = this.ParameterCommitFinalize(EParameterType, out oCommitError);
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.OK);
                }
            }

            return iRetVal;
        }

        protected override SCommunicationError ParameterBeginPostHook()
        {
            // Protocols below 1.2 get a fixed 170 ms pause after the download starts. From 1.2 on
            // the longer BeginParameterDownloadTimeout is used instead.
            if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(1, 2)) < 0)
            {
                Thread.Sleep(C_BEGIN_PARA_DOWNLOAD_TIMEOUT_MC);
            }
            return new SCommunicationError(ECommunicationError.OK);

        }

        /// <summary>
        /// A multicast member skips the per-node XCP_ON here, because MulticastConnect switches
        /// nodes on by broadcast.
        /// </summary>
        protected override SCommunicationError PreXCPConnectHook()
        {
            if (Container == null)
            {
                return this.PreXCPConnectHookInternal();
            }
            else
            {
                return new SCommunicationError(ECommunicationError.OK);
            }
        }

        private SCommunicationError PreXCPConnectHookInternal()
        {
            // Sends XCP_ON to the node's service address up to three times, until the node echoes
            // its address with ACK. A missing service address returns OK without sending. Any port
            // other than a shared LIN wrapper is rejected.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            byte[] aData = new byte[6];

            if (ControlboxVersionInfo.ServiceAddress == null || ControlboxVersionInfo.ServiceAddress.Length < 1)
            {
                return new SCommunicationError(ECommunicationError.OK);
            }

            if (!(Serial is ISharedPortWrapperLIN))
            {
                return new SCommunicationError(ECommunicationError.MCD_LLD_WRONG_INTERFACE_OR_XCP_SHARED);
            }

            DeviceUnlocked = false;
            int iLastReadTimeout = Serial.ReadTimeout;
            try
            {
                Serial.ReadTimeout = C_SERVICE_TIMEOUT;
                for (int i = 0; i < 3; i++)
                {

                    Serial.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { ControlboxVersionInfo.ServiceAddress[0], C_SERVICE_CMD_XCP_ON }, 0, 2);

                    int iBytesRead = Serial.Read(C_PID_SERVICE_DEVICE_REQUEST, out aData, 0, 6);
                    // The hash is taken from answer bytes 2 to 5 whenever the stored hash is still
                    // 0, before the ACK is checked.
                    if (ControlboxVersionInfo.UniqueIDHash == 0)
                    {
                        this.oControlboxVersionInfo.UniqueIDHash = BitConverter.ToUInt32(aData, 2);
                    }

                    if (iBytesRead > 0)
                    {
                        if (aData[0] == ControlboxVersionInfo.ServiceAddress[0] && aData[1] == C_SERVICE_ACK)
                        {
                            iRetVal = new SCommunicationError(ECommunicationError.OK);
                            break;
                        }
                    }
                    // Each attempt without an ACK stores RECEIVE_TIMEOUT; a later ACK overwrites
                    // it and ends the loop.
                    iRetVal = new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
                }
            }
            finally
            {
                Serial.ReadTimeout = iLastReadTimeout;
            }


            return iRetVal;
        }

        protected override SCommunicationError PostXCPDisconnectHook()
        {
            // Mirror of the connect hook: sends XCP_OFF up to four times and accepts an answer
            // that echoes the service address with ACK. Only 2 answer bytes are read. The port's
            // read timeout is restored in finally.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            byte[] aData = new byte[] { };

            if (!(Serial is ISharedPortWrapperLIN))
            {
                return new SCommunicationError(ECommunicationError.MCD_LLD_WRONG_INTERFACE_OR_XCP_SHARED);
            }

            int iLastReadTimeout = Serial.ReadTimeout;
            try
            {
                Serial.ReadTimeout = C_SERVICE_TIMEOUT;
                for (int i = 0; i < 4; i++)
                {
                    Serial.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { ControlboxVersionInfo.ServiceAddress[0], C_SERVICE_CMD_XCP_OFF }, 0, 2);
                    int iBytesRead = Serial.Read(C_PID_SERVICE_DEVICE_REQUEST, out aData, 0, 2);

                    if (iBytesRead > 0)
                    {
                        if (aData[0] == ControlboxVersionInfo.ServiceAddress[0] && aData[1] == C_SERVICE_ACK)
                        {
                            iRetVal = new SCommunicationError(ECommunicationError.OK, 0);
                            break;
                        }
                    }
                    iRetVal = new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
                }
            }
            finally
            {
                Serial.ReadTimeout = iLastReadTimeout;
            }


            return iRetVal;
        }

        protected override SCommunicationError ReadDynamic(EDataLocation EDataLocation, out byte[] aReadData, long lAddress, int iMinBytesToRead, int iNumOfSizeBytes)
        {
            // In multicast the container is flagged for a dynamic ID read. When the container
            // cannot read this size format for this node, multicast is paused so the read goes
            // unicast. The flag and the pause are reset in finally.
            bool bTempPPPCommunication = PauseMulticastCommunication;
            try
            {
                if (this.MulticastActive)
                {
                    this.Container.ReadDynamicID = true;
                    PauseMulticastCommunication = !this.Container.MulticastDynamicIDReadSupported(this, iNumOfSizeBytes);
                }

                return base.ReadDynamic(EDataLocation, out aReadData, lAddress, iMinBytesToRead, iNumOfSizeBytes);
            }
            finally
            {
                if (this.Container != null) this.Container.ReadDynamicID = false;
                PauseMulticastCommunication = bTempPPPCommunication;
            }
        }

        public SCommunicationError Read(int iParameterID, out byte[] aReadData, int iBytesToRead, bool bFirstRead)
        {
            return Read(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, iParameterID, out aReadData, iBytesToRead, bFirstRead);
        }
        /// <summary>
        /// The parameter value comes back as a long. BitConverter.GetBytes(long) always yields 8
        /// bytes, so the array can be longer than iBytesToRead.
        /// </summary>
        public override SCommunicationError Read(EParameterTypes oParameterType, int iParameterID, out byte[] aReadData, int iBytesToRead, bool bFirstRead)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            aReadData = new byte[iBytesToRead];
            long lReadData;
            iRetVal = Read(oParameterType, iParameterID, out lReadData, iBytesToRead, bFirstRead);
            if (!iRetVal.IsError)
            {
                aReadData = BitConverter.GetBytes(lReadData);
            }
            return iRetVal;
        }
        /// <summary>
        /// Only factory parameters are supported. bFirstRead loads the image once into a cache that
        /// later reads reuse. An unknown ID returns FILE_NOT_EXISTS, and reading before any image
        /// was cached returns OBJECT_UNINITIALIZED.
        /// </summary>
        public SCommunicationError Read(EParameterTypes oParameterType, int iParameterID, out long parameterValue, int iBytesToRead, bool bFirstRead)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            parameterValue = 0;
            if (oParameterType == EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION)
            {
                try
                {
                    if (bFirstRead)
                    {
                        IFactoryParameter imageFactory = new FactoryParameterDMS();
                        iRetVal = ReadFactoryParameterImage(out imageFactory);
                        if (iRetVal.IsError) return iRetVal;
                        _Read_oFactoryParameter = imageFactory;
                    }
                    if (_Read_oFactoryParameter != null)
                    {
                        if (_Read_oFactoryParameter.Payload.ContainsKey(iParameterID))
                        {
                            parameterValue = this._Read_oFactoryParameter.Payload[iParameterID];
                        }
                        else
                        {
                            iRetVal = new SCommunicationError(ECommunicationError.FILE_NOT_EXISTS);
                        }
                    }
                    else
                    {
                        iRetVal = new SCommunicationError(ECommunicationError.OBJECT_UNINITIALIZED);
                    }
                }
                catch (Exception e)
                {
                    iRetVal = new SCommunicationError(ECommunicationError.UNKNOWN_ERROR, e);
                }
            }
            else
            {
                return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
            }

            return iRetVal;
        }

        /// <summary>
        /// Factory image cached by the first read and reused by later reads until the next read
        /// with bFirstRead set.
        /// </summary>
        private IFactoryParameter _Read_oFactoryParameter;

        /// <summary>
        /// The default has no image and returns NOT_SUPPORTED, so factory reads and writes work
        /// only in a subclass that overrides this method.
        /// </summary>
        protected virtual SCommunicationError ReadFactoryParameterImage(out IFactoryParameter oFactoryParameter)
        {
            oFactoryParameter = null;
            return new SCommunicationError(ECommunicationError.NOT_SUPPORTED);
        }

        /// <summary>
        /// Picks the task-based or the direct raw transfer according to UseTransferThreading.
        /// </summary>
        internal override SCommunicationError TransferRawPacket(byte[] aPacketToSend, int iBytesToSend, out byte[] aPacketToReceive, int iBytesToReceive)
        {
            if (UseTransferThreading)
            {
                return this.TransferRawPacketTask(aPacketToSend, iBytesToSend, out aPacketToReceive, iBytesToReceive);
            }
            else
            {
                return this.TransferRawPacketInternal(aPacketToSend, iBytesToSend, out aPacketToReceive, iBytesToReceive);
            }
        }

        private SCommunicationError TransferRawPacketTask(byte[] aPacketToSend, int iBytesToSend, out byte[] aPacketToReceive, int iBytesToReceive)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            byte[] tmpaPacketToSend = aPacketToSend;
            byte[] tmpaPacketToReceive = new byte[iBytesToReceive];

            // The 200 ms wait does not cancel the task. On a timeout the inner transfer is still
            // awaited, so the serial port is free again before RECEIVE_TIMEOUT is returned.
            Task oTransfer = Task.Run(() => iRetVal = TransferRawPacketInternal(tmpaPacketToSend, iBytesToSend, out tmpaPacketToReceive, iBytesToReceive));
            if (!oTransfer.Wait(TimeSpan.FromMilliseconds(200)))
            {
                oTransfer.Wait();
                iRetVal = new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
            }
            // Out values of the inner call are copied back after the wait, so the caller sees the
            // task's receive buffer.
            aPacketToSend = tmpaPacketToSend;
            aPacketToReceive = tmpaPacketToReceive;
            return iRetVal;
        }

        /// <summary>
        /// Only global and factory commits go to the threaded path; other types use the base on the
        /// calling thread.
        /// </summary>
        public override SCommunicationError ParameterCommit(EParameterTypes EParameterType, bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            oCommitError = EXCPCommitErrors.NONE;
            if (UseImageReadWriteThreading &&
                (EParameterType == EParameterTypes.PARAMETER_GLOBAL | EParameterType == EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION))
            {
                return ParameterCommitThreading(EParameterType, bAvoidS0, out oCommitError);
            }
            else
            {
                return base.ParameterCommit(EParameterType, bAvoidS0, out oCommitError);
            }

        }

        private SCommunicationError ParameterCommitThreading(EParameterTypes EParameterType, bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            // Runs the base commit on a background thread while the calling thread polls a
            // finished flag every millisecond and refreshes the UI roughly every 50 polls. Join
            // makes sure the thread has ended before its results are read.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            oCommitError = EXCPCommitErrors.NONE;

            int animationCounter = 0;
            bool bTaskFinished = false;
            EXCPCommitErrors tempoErrorPacket = oCommitError;

            Thread edsTask = new Thread(() =>
            {
                iRetVal = base.ParameterCommit(EParameterType, bAvoidS0, out tempoErrorPacket);
                bTaskFinished = true;
            })
            {
                IsBackground = (true)
            };

            edsTask.Start();
            while (!bTaskFinished)
            {
                if (animationCounter >= 50)
                {
                    GarroVik.Communication.Communication.GUIUpdate();
                    animationCounter = 0;
                }
                Thread.Sleep(1);
                animationCounter++;
            }

            edsTask.Join();

            oCommitError = tempoErrorPacket;
            return iRetVal;
        }

        /// <summary>
        /// With image threading the commit runs on a task limited to 5000 ms, otherwise on the
        /// calling thread.
        /// </summary>
        public override SCommunicationError ParameterCommit(bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            oCommitError = EXCPCommitErrors.NONE;
            if (UseImageReadWriteThreading)
            {
                return ParameterCommitTask(bAvoidS0, out oCommitError);
            }
            else
            {
                return base.ParameterCommit(bAvoidS0, out oCommitError);
            }

        }

        /// <summary>
        /// A timeout only replaces the result with RECEIVE_TIMEOUT. The wait does not cancel the
        /// task, and the commit keeps running in the background.
        /// </summary>
        private SCommunicationError ParameterCommitTask(bool bAvoidS0, out EXCPCommitErrors oCommitError)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            EXCPCommitErrors tempoErrorPacket = EXCPCommitErrors.NONE;

            if (!Task.Run(() => iRetVal = base.ParameterCommit(bAvoidS0, out tempoErrorPacket)).Wait(TimeSpan.FromMilliseconds(5000)))
            {
                iRetVal = new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
            }
            oCommitError = tempoErrorPacket;
            return iRetVal;
        }


        public override SCommunicationError BeginParameterDownload(EParameterTypes ParameterType)
        {
            // The pause state is saved and restored around the whole call, so any pause set during
            // the download start is undone. Global and factory types with image threading run on a
            // task limited to 200 ms.
            bool bTempPPPCommunication = PauseMulticastCommunication;
            try
            {
                if (UseImageReadWriteThreading && (ParameterType == EParameterTypes.PARAMETER_GLOBAL | ParameterType == EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION))
                {
                    return BeginParameterDownloadTask(ParameterType);
                }
                else
                {
                    return base.BeginParameterDownload(ParameterType);
                }
            }
            finally
            {
                PauseMulticastCommunication = bTempPPPCommunication;
            }
        }

        private SCommunicationError BeginParameterDownloadTask(EParameterTypes ParameterType)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);

            // After 200 ms RECEIVE_TIMEOUT is returned, while the task itself keeps running.
            if (!Task.Run(() => iRetVal = base.BeginParameterDownload(ParameterType)).Wait(TimeSpan.FromMilliseconds(200)))
            {
                iRetVal = new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
            }
            return iRetVal;
        }

        public override SCommunicationError BeginParameterDownload()
        {
            bool bTempPPPCommunication = PauseMulticastCommunication;
            try
            {
                // From protocol 1.2 on a multicast member unlocks the global parameter location
                // before the download starts.
                if (MulticastActive)
                {
                    if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(1, 2)) >= 0)
                    {
                        UnlockProtectedRessourceDataLocation(EDataLocation.PARAMETER_GLOBAL);
                    }
                }

                if (UseImageReadWriteThreading)
                {
                    return BeginParameterDownloadTask();
                }
                else
                {
                    return base.BeginParameterDownload();
                }
            }
            finally
            {
                PauseMulticastCommunication = bTempPPPCommunication;
            }
        }

        private SCommunicationError BeginParameterDownloadTask()
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);

            if (!Task.Run(() => iRetVal = base.BeginParameterDownload()).Wait(TimeSpan.FromMilliseconds(200)))
            {
                iRetVal = new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
            }
            return iRetVal;
        }

        /// <summary>
        /// Reads of global or factory parameter memory with image threading go to a task limited to
        /// 10000 ms; all other locations use the base directly.
        /// </summary>
        public override SCommunicationError Read(EDataLocation EDataLocation, out byte[] aReadData, long lAddress, int iBytesToRead, int iReadChunkSize)
        {
            if (UseImageReadWriteThreading && (EDataLocation == EDataLocation.PARAMETER_GLOBAL | EDataLocation == EDataLocation.FACTORY_PARAMETER))
            {
                return ReadTask(EDataLocation, out aReadData, lAddress, iBytesToRead, iReadChunkSize);
            }
            else
            {
                return base.Read(EDataLocation, out aReadData, lAddress, iBytesToRead, iReadChunkSize);
            }
        }

        public override SCommunicationError Read(EDataLocation EDataLocation, out byte[] aReadData, long lAddress, int iBytesToRead)
        {
            if (UseImageReadWriteThreading && (EDataLocation == EDataLocation.PARAMETER_GLOBAL | EDataLocation == EDataLocation.FACTORY_PARAMETER))
            {
                return ReadTask(EDataLocation, out aReadData, lAddress, iBytesToRead);
            }
            else
            {
                return base.Read(EDataLocation, out aReadData, lAddress, iBytesToRead);
            }
        }

        /// <summary>
        /// After 10000 ms RECEIVE_TIMEOUT is returned together with the pre-allocated zero buffer;
        /// the task is not cancelled.
        /// </summary>
        private SCommunicationError ReadTask(EDataLocation EDataLocation, out byte[] aReadData, long lAddress, int iBytesToRead, int iReadChunkSize)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            byte[] tempaReadData = new byte[iBytesToRead];

            if (!Task.Run(() => iRetVal = base.Read(EDataLocation, out tempaReadData, lAddress, iBytesToRead, iReadChunkSize)).Wait(TimeSpan.FromMilliseconds(10000)))
            {
                iRetVal = new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
            }
            aReadData = tempaReadData;
            return iRetVal;
        }

        private SCommunicationError ReadTask(EDataLocation EDataLocation, out byte[] aReadData, long lAddress, int iBytesToRead)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            byte[] tempaReadData = new byte[iBytesToRead];

            if (!Task.Run(() => iRetVal = base.Read(EDataLocation, out tempaReadData, lAddress, iBytesToRead)).Wait(TimeSpan.FromMilliseconds(10000)))
            {
                iRetVal = new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
            }
            aReadData = tempaReadData;
            return iRetVal;
        }

        public override SCommunicationError Write(EDataLocation EDataLocation, byte[] aWriteData, long lAddress, int iBytesToWrite)
        {
            // The optional comm-mode flags are saved and restored in finally. For ID writes below
            // protocol 1.2, identification is switched off only for the duration of this write.
            var eTempID = SGetCommModeInfo.CommModeOptional;
            try
            {
                /* XCP ID generation needs to activated for write operation, otherwise wrong FKT-P0410 is generated for block transfers with INCA, (CANape works). */
                if (EDataLocation == EDataLocation.ID)
                {
                    if (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(new Version(1, 2)) < 0)
                    {
                        /* Disable DAQ ID generation*/
                        SGetCommModeInfo.CommModeOptional &= ~ECOMM_MODE_OPTIONALS.IDENTIFICATION;
                    }

                }

                if (UseImageReadWriteThreading && (EDataLocation == EDataLocation.PARAMETER_GLOBAL | EDataLocation == EDataLocation.FACTORY_PARAMETER))
                {
                    return WriteTask(EDataLocation, aWriteData, lAddress, iBytesToWrite);
                }
                else
                {
                    return base.Write(EDataLocation, aWriteData, lAddress, iBytesToWrite);
                }
            }
            finally
            {
                SGetCommModeInfo.CommModeOptional = eTempID;
            }
        }

        /// <summary>
        /// Image writes get 60000 ms, much longer than reads, before RECEIVE_TIMEOUT is returned.
        /// </summary>
        private SCommunicationError WriteTask(EDataLocation EDataLocation, byte[] aWriteData, long lAddress, int iBytesToWrite)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);

            if (!Task.Run(() => iRetVal = base.Write(EDataLocation, aWriteData, lAddress, iBytesToWrite)).Wait(TimeSpan.FromMilliseconds(60000)))
            {
                iRetVal = new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
            }
            return iRetVal;
        }

        public SCommunicationError Write(int iParameterID, byte[] aWriteData, bool bFirstWrite)
        {
            return Write(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, iParameterID, aWriteData, bFirstWrite);
        }
        /// <summary>
        /// Converts the long to its 8 bytes, but the byte overload keeps only the first 4 as an
        /// Int32. Example on a little-endian machine: 0x1_0000_0005 is stored as 5.
        /// </summary>
        public SCommunicationError Write(EParameterTypes oParameterType, int iParameterID, long parameterValue, bool bFirstWrite)
        {
            return Write(oParameterType, iParameterID, BitConverter.GetBytes(parameterValue), bFirstWrite);
        }
        /// <summary>
        /// Factory writes only collect values. bFirstWrite loads the image to merge into, an ID
        /// written twice keeps its last value, and short arrays are zero-padded to 4 bytes. Example
        /// on a little-endian machine: {0x01, 0x02} becomes 0x0201 = 513. Nothing reaches the
        /// device until SingleParameterCommit.
        /// </summary>
        public override SCommunicationError Write(EParameterTypes oParameterType, int iParameterID, byte[] aWriteData, bool bFirstWrite)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            if (oParameterType == EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION)
            {
                if (bFirstWrite)
                {
                    iRetVal = ReadFactoryParameterImage(out oFactoryParameter);
                }
                if (!iRetVal.IsError)
                {
                    if (dictMergeFWParam.ContainsKey(iParameterID))
                    {
                        dictMergeFWParam.Remove(iParameterID);
                    }

                    if (aWriteData.Length < 4)
                    {
                        Array.Resize(ref aWriteData, 4);
                    }

                    dictMergeFWParam.Add(iParameterID, (long)BitConverter.ToInt32(aWriteData, 0));
                }
            }
            else
            {
                return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
            }
            return iRetVal;
        }

        /// <summary>
        /// Values waiting to be merged into the factory image, by parameter ID. The commit path
        /// does not clear it, so values stay in it for later commits.
        /// </summary>
        private Dictionary<int, long> dictMergeFWParam = new Dictionary<int, long>();
        /// <summary>
        /// Image loaded by the first Write; SingleParameterCommitFactoryInternal builds the merged
        /// image from it.
        /// </summary>
        private IFactoryParameter oFactoryParameter = null;

        private SCommunicationError SingleParameterCommitFactoryInternal(out EXCPCommitErrors oCommitError)
        {
            // Requires an image loaded by a first write. Builds the merged image for the device's
            // factory config version, then starts the factory download, writes the image from
            // address 0 and commits it with S0 allowed. A failed build returns IMAGE_INCONSISTENT
            // without touching the device. Exceptions become UNKNOWN_ERROR.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            oCommitError = EXCPCommitErrors.NONE;
            try
            {
                //check if unavoidable threnes ar set, only commit present in own data...
                if (oFactoryParameter != null)
                {
                    byte[] aDataToSend = new byte[] { };
                    List<string> liTmp = new List<string>();
                    if (oFactoryParameter.Build(ControlboxVersionInfo.FactoryConfigVersion, out aDataToSend, dictMergeFWParam, out liTmp))
                    {
                        iRetVal = BeginParameterDownloadFactory();
                        if (!iRetVal.IsError)
                        {
                            iRetVal = Write(EDataLocation.FACTORY_PARAMETER, aDataToSend, 0, aDataToSend.Length);
                        }
                    }
                    else
                    {
                        return new SCommunicationError(ECommunicationError.IMAGE_INCONSISTENT);
                    }

                    if (!iRetVal.IsError)
                    {
                        iRetVal = ParameterCommitFactory(false, out oCommitError);
                    }
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.OBJECT_UNINITIALIZED);
                }
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.UNKNOWN_ERROR, e);
            }
            return iRetVal;

        }

        /// <summary>
        /// Without a burst mode this reports only whether the node answers a ping.
        /// </summary>
        public override bool SendBurst()
        {
            // no burst implemented for XCPOnLIN

            return IsOnline();
        }

        /// <summary>
        /// Tests, if the communication to the HAND_HELD is possible. Set actual com timeout to hand held timeout. After connection check set original timeout back.
        /// </summary>
        public override bool IsOnline()
        {
            // Pings the node's service address once, with the connection-check timeout and no
            // retries. It counts as online only when the answer echoes the address, carries ACK
            // and has the stored unique ID hash. The previous timeout, retry counts and
            // error-retry flag are restored before returning.
            int iBytesWritten = 0;
            int iLastReadTimeout = 0;
            int iLastTransferRetriesData = 0;
            int iLastTransferRetriesRawPacket = 0;
            bool bLastTransferRetriesDataOnErrorReturn = false;
            byte[] aData = new byte[6];

            if (!(Serial is ISharedPortWrapperLIN))
            {
                return false;
            }
            iLastReadTimeout = this.ReadTimeout; //There is no Handheld on the LIN line. Thus we have to reduce timeout and number of retries
            iLastTransferRetriesRawPacket = this.TransferRetriesRawPacket;
            iLastTransferRetriesData = this.TransferRetriesData;
            bLastTransferRetriesDataOnErrorReturn = this.TransferRetriesDataOnErrorReturn;

            // Initializing the port also switches it back to LIN master if another mode was
            // active.
            SCommunicationError iRetVal = this.InitSerialInterface();

            if (iRetVal.IsError) return false;

            try
            {
                this.ReadTimeout = this.ConnectionCheckTimeout;
            }
            catch (Exception)
            {
                return false;
            }
            // With 0 retries the loop below makes one attempt.
            this.TransferRetriesRawPacket = TRANSFER_RETRIES_CONNECTION_CHECK;
            this.TransferRetriesData = TRANSFER_RETRIES_CONNECTION_CHECK;
            this.TransferRetriesDataOnErrorReturn = true;

            for (int i = 0; i <= this.TransferRetriesData; i++)
            {
                iBytesWritten = Serial.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { ControlboxVersionInfo.ServiceAddress[0], C_SERVICE_CMD_PING }, 0, 2);

                if (iBytesWritten >= 0)
                {
                    iBytesWritten = Serial.Read(C_PID_SERVICE_DEVICE_REQUEST, out aData, 0, 6);

                    // Bytes 2 to 5 hold the hash. A node at the same address with a different hash
                    // is treated as offline, which catches a swapped device.
                    if (iBytesWritten >= 0 && aData.Length > 1) //DMS requires extra byte to respond to PING request. Handheld does not.
                    {
                        uint uiUniqueIDHash = BitConverter.ToUInt32(aData, 2);
                        if (aData[0] == ControlboxVersionInfo.ServiceAddress[0] && aData[1] == C_SERVICE_ACK && ControlboxVersionInfo.UniqueIDHash == uiUniqueIDHash)
                        {
                            ((ISharedPortWrapperLIN)Serial).ResetWakeUpTime();
                            iBytesWritten = 0;
                            break;
                        }
                        else
                        {
                            // −40 only marks a failed attempt, so the final check returns false.
                            iBytesWritten = -40;
                        }
                    }
                    else
                    {
                        iBytesWritten = -40;
                    }
                }
            }

            try
            {
                this.ReadTimeout = iLastReadTimeout;
            }
            catch (Exception)
            {
                return false;
            }
            this.TransferRetriesRawPacket = iLastTransferRetriesRawPacket;
            this.TransferRetriesData = iLastTransferRetriesData;
            this.TransferRetriesDataOnErrorReturn = bLastTransferRetriesDataOnErrorReturn;

            if (iBytesWritten < 0)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Deprecated. Use IsOnline() instead!
        /// </summary>
        public override bool IsAlive()
        {
            // Runs a full XCP connect and logs how long it took.
            DateTime tTimer = DateTime.Now;
            try
            {
                if (IsAlive(-1, -1))
                {
                    return true;
                }
            }
            finally
            {
                ShowAndLogDebugMessage("IsAlive(): Time [ms]: " + DateTime.Now.Subtract(tTimer).TotalMilliseconds, EDebugLevel.INFORMATION);
            }
            return false;
        }

        public bool IsAlive(int intNumberOfRetries, int intTimeout)
        {
            // Disables the unicast fallback during the connect, so a failed multicast attempt
            // reports failure instead of retrying unicast. The previous setting is restored in
            // finally.
            bool oUnicastRetryOnFail = this.UnicastRetryOnFail;
            try
            {
                this.UnicastRetryOnFail = false;
                SCommunicationError sCommunicationError = this.Connect();
                if (sCommunicationError.IsError)
                {
                    return false;
                }
                return true;
            }
            finally
            {
                this.UnicastRetryOnFail = oUnicastRetryOnFail;
            }
        }

        public override SCommunicationError ReadFaultEntries(out List<StructFaultEntry> SFaultEntries)
        {
            // Reads the fault count first and stops with OK and 0 when there are none. It then
            // reads the diagnosis version once and each entry by index. Entries that fail to read
            // are skipped, but the result still reports the count given by the device.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            Version DiagVersion = new Version(0, 0, 0);
            int iNumberOfFaults = -1;

            SFaultEntries = new List<StructFaultEntry>();

            iRetVal = ReadNumberOfLoggedFaults(out iNumberOfFaults);
            if (iRetVal.IsError)
            {
                return iRetVal;
            }
            else if (iNumberOfFaults == 0)
            {
                return new SCommunicationError(ECommunicationError.OK, 0);
            }

            iRetVal = ReadFaultEntryDiagVersion(out DiagVersion);
            if (iRetVal.IsError)
            {
                return iRetVal;
            }

            for (int i = 0; i < iNumberOfFaults; i++)
            {
                byte[] aRetval = new byte[2];
                int iRetValLength = 2;

                iRetVal = ReadFaultEntry(out aRetval, i, ref iRetValLength);
                if (iRetVal.IsError)
                {
                    continue;
                }

                // create tempo entry
                StructFaultEntry sFaultEntry = new StructFaultEntry();
                sFaultEntry.DiagVersion = DiagVersion;
                sFaultEntry.DeviceClass = this.GetDeviceClassEnum();
                sFaultEntry.CurrentFaultEntryNumber = i;
                sFaultEntry.Data = aRetval;

                SFaultEntries.Add(sFaultEntry);
            }

            return new SCommunicationError(ECommunicationError.OK, iNumberOfFaults);
        }

        public override SCommunicationError ReadFaultEntry(out byte[] aDataRead, int iFaultEntryNumber, ref int iFaultEntryLength)
        {
            // Reads one fault entry from dynamic fault memory, using the entry number as the
            // address and 2 size bytes. On success the ref length is updated to the number of
            // bytes actually read.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);

            iRetVal = ReadDynamic(EDataLocation.FAULT_MEMORY, out aDataRead, iFaultEntryNumber, iFaultEntryLength, 2);

            if (!iRetVal.IsError && aDataRead != null && aDataRead.Length > 0)
            {
                iFaultEntryLength = aDataRead.Length;
            }

            return iRetVal;
        }

        public sealed override SCommunicationError GetVersion(out StructVersionInfo SVersionInfo)
        {
            // Adds the fixed LIN traits to the version read from the device, then pings the
            // service address. A successful ping replaces the unique ID hash and sets multicast
            // support from the answer. A failed ping keeps the earlier hash and turns multicast
            // off. The result is stored as ControlboxVersionInfo.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            byte[] aHashID = new byte[4];

            iRetVal = GetVersionInternal(out SVersionInfo);
            if (!iRetVal.IsError)
            {
                SVersionInfo.DeviceClass = EDeviceClasses.XCPOnLINDevices;
                SVersionInfo.MultiDeviceSupport = true;
                SVersionInfo.CANDevice = false;
                SVersionInfo.BusType = EBUSType.LIN;
                SVersionInfo.DongleSupport = false;
                SVersionInfo.ShowSecretLevel = true;
                SVersionInfo.Endianess = EEndian.LittleEndian;
                SVersionInfo.SingleParameterParameterization = ESingleParameterParameterizations.IMAGE_MERGE;

                bool bMulticastActive;
                if (PingNode(Serial, SVersionInfo.ServiceAddress, out bMulticastActive, out aHashID))
                {
                    UInt32 uiUniqueIDHashActual = BitConverter.ToUInt32(aHashID, 0);
                    SVersionInfo.UniqueIDHash = uiUniqueIDHashActual;
                    SVersionInfo.MultiCastSupport = bMulticastActive;
                }
                else
                {
                    SVersionInfo.MultiCastSupport = false;
                }
                // The unique device identifier is the same value as the hash.
                SVersionInfo.UniqueDeviceIdentifier = SVersionInfo.UniqueIDHash;
                // PPP IDs are the base values plus the service address. Example: service address 2
                // gives send ID 18 and receive ID 26.
                SVersionInfo.SendAddressPPPMulticast = new[] { (byte)(C_PPP_COMMAND + SVersionInfo.ServiceAddress[0]) };
                SVersionInfo.ReceiveAddressPPPMulticast = new[] { (byte)(C_PPP_RESPONSE + SVersionInfo.ServiceAddress[0]) };

                // Drive identification is enabled only for the six inline product types.
                SVersionInfo.DriveIdentificationSupport =
                    SVersionInfo.ProductType == EProductType.DM_INLINE_GENERIC ||
                    SVersionInfo.ProductType == EProductType.DM_INLINE_SINGLESTAGE ||
                    SVersionInfo.ProductType == EProductType.DM_INLINE_DUALSTAGE ||
                    SVersionInfo.ProductType == EProductType.DM_INLINE_LOW_VOLTAGE_GENERIC ||
                    SVersionInfo.ProductType == EProductType.DM_INLINE_LOW_VOLTAGE_SINGLESTAGE ||
                    SVersionInfo.ProductType == EProductType.DM_INLINE_LOW_VOLTAGE_DUALSTAGE;

                ControlboxVersionInfo = SVersionInfo;
            }

            return iRetVal;
        }

        /// <summary>
        /// Selects the production-data source: false reads ID memory, true reads eight factory
        /// parameters from the image.
        /// </summary>
        public bool ReadProductionDataFromImage { get; set; } = false;
        public override SCommunicationError ReadProductionData(out string sData)
        {
            // Formats the 32 raw bytes as uppercase hex without separators, 64 characters. Data of
            // any other length returns INVALID_SERIAL_IF_RESPONSE.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            byte[] aData = new byte[C_PRODUCTION_DATA_LENGTH];
            sData = "";
            iRetVal = ReadProductionDataRaw(out aData);
            if (iRetVal.IsError)
            {
                return iRetVal;
            }

            if (aData != null && aData.Length == C_PRODUCTION_DATA_LENGTH)
            {
                sData = "";
                for (int i = 0; i < C_PRODUCTION_DATA_LENGTH; i++)
                {
                    sData += aData[i].ToString("X2");
                }
                return iRetVal;
            }
            return new SCommunicationError(ECommunicationError.INVALID_SERIAL_IF_RESPONSE);
        }

        public override SCommunicationError ReadProductionDataRaw(out byte[] aData)
        {
            // In image mode, the eight parameter IDs step by 4 and each gives one 4-byte slice,
            // placed at offsets 0, 4, … 28 of the 32-byte buffer. Only the first read loads the
            // image; the rest reuse the cache.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            aData = new byte[C_PRODUCTION_DATA_LENGTH];

            if (!ReadProductionDataFromImage)
            {
                iRetVal = ReadProductionDataRawID(out aData);
            }
            else
            {
                int iDataOffset = 0;
                foreach (int iPID in new int[] { 7107, 7111, 7115, 7119, 7123, 7127, 7131, 7135 })
                {
                    byte[] tmpaData = new byte[] { };
                    iRetVal = Read(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, iPID, out tmpaData, 4, iDataOffset == 0);
                    if (iRetVal.IsError) return iRetVal;
                    if (tmpaData == null || tmpaData.Length < 4) return new SCommunicationError(ECommunicationError.INVALID_SERIAL_IF_RESPONSE);

                    Array.Copy(tmpaData, 0, aData, iDataOffset, 4);
                    iDataOffset += 4;
                }
            }

            return iRetVal;
        }

        /// <summary>
        /// Reads 32 bytes of ID memory from address 0x10 in chunks of 16 bytes. The output is
        /// replaced only on success.
        /// </summary>
        private SCommunicationError ReadProductionDataRawID(out byte[] aData)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            byte[] aDataTempo = new byte[C_PRODUCTION_DATA_LENGTH];

            aData = new byte[C_PRODUCTION_DATA_LENGTH];
            iRetVal = Read(EDataLocation.ID, out aDataTempo, 0x0010, C_PRODUCTION_DATA_LENGTH, 0x10);
            if (!iRetVal.IsError)
            {
                aData = aDataTempo;
            }
            return iRetVal;
        }


        /// <summary>
        /// Same ID read as ReadProductionDataRawID, but it requires exactly 32 bytes and returns an
        /// empty string on any error.
        /// </summary>
        [Obsolete]
        private string ReadProductionDataHexStringID()
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            byte[] aData = new byte[C_PRODUCTION_DATA_LENGTH];
            string sData = "";

            iRetVal = Read(EDataLocation.ID, out aData, 0x0010, C_PRODUCTION_DATA_LENGTH, 0x10);
            if (!iRetVal.IsError && iRetVal.AffectedDataBytesOrElements == C_PRODUCTION_DATA_LENGTH)
            {
                sData = "";
                for (int i = 0; i < C_PRODUCTION_DATA_LENGTH; i++)
                {
                    sData += aData[i].ToString("X2");
                }
                return sData;
            }
            else
            {
                return "";
            }
        }

        /// <summary>
        /// Targets the unassigned node ID, so only a node without an address is renumbered.
        /// </summary>
        public static SCommunicationError ReAssigenNode(IPortWrapper oSerial, byte bNewNodeAddress)
        {
            return ReAssigenNode(oSerial, C_SERVICE_UNASSIGNED_NODE_ID, bNewNodeAddress);
        }
        /// <summary>
        /// Pings the node, then sends REASSIGNED with the new address. It expects the ACK from the
        /// old address, as Search4SlavesInternal does. A collision on the ping returns
        /// BUS_DETECTION_ERROR. A missing ACK returns TIMEOUT_OCCURED. Timeouts are set to the
        /// service value and restored in finally.
        /// </summary>
        public static SCommunicationError ReAssigenNode(IPortWrapper oSerial, byte bAddress, byte bNewNodeAddress)
        {
            byte[] aReadHeader = new byte[6];

            if (!(oSerial is ISharedPortWrapperLIN))
            {
                return new SCommunicationError(ECommunicationError.MCD_LLD_WRONG_INTERFACE_OR_XCP_SHARED);
            }

            ISharedPortWrapperLIN oSerialLIN = (ISharedPortWrapperLIN)oSerial;
            int iLastWriteTimeout = oSerialLIN.WriteTimeout;
            int iLastReadTimeout = oSerialLIN.ReadTimeout;

            try
            {
                oSerialLIN.WriteTimeout = C_SERVICE_TIMEOUT;
                oSerialLIN.ReadTimeout = C_SERVICE_TIMEOUT;

                // Ping Request
                if (oSerialLIN.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { bAddress, C_SERVICE_CMD_PING }, 0, 2) >= 0)
                {
                    if (oSerialLIN.Read(C_PID_SERVICE_DEVICE_REQUEST, out aReadHeader, 0, 6) >= 0 && aReadHeader.Length > 1)
                    {
                        if (oSerialLIN.BusCollisionDetected)
                        {
                            return new SCommunicationError(ECommunicationError.BUS_DETECTION_ERROR);
                        }
                        if (aReadHeader[0] == bAddress && aReadHeader[1] == C_SERVICE_ACK)
                        {
                            // send ReAssigend Requeset with own calculated address
                            if (oSerialLIN.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { bAddress, C_SERVICE_CMD_REASSIGNED, bNewNodeAddress }, 0, 3) >= 0)
                            {
                                oSerialLIN.Read(C_PID_SERVICE_DEVICE_REQUEST, out aReadHeader, 0, 6);
                                if (aReadHeader[0] == bAddress && aReadHeader[1] == C_SERVICE_ACK)
                                {
                                    return new SCommunicationError(ECommunicationError.OK);
                                }
                                else
                                {
                                    return new SCommunicationError(ECommunicationError.TIMEOUT_OCCURED);
                                }
                            }
                            else
                            {
                                return new SCommunicationError(ECommunicationError.LLD_WRITE_ERROR);
                            }
                        }
                        else
                        {
                            return new SCommunicationError(ECommunicationError.TIMEOUT_OCCURED);
                        }
                    }
                    else
                    {
                        return new SCommunicationError(ECommunicationError.NO_SERIAL_IF_RESPONSE);
                    }
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.NO_SERIAL_IF_RESPONSE);
                }
            }
            finally
            {
                oSerialLIN.WriteTimeout = iLastWriteTimeout;
                oSerialLIN.ReadTimeout = iLastReadTimeout;
            }
        }

        /// <summary>
        /// Broadcasts S0 to every node once and then always waits C_WEEDING_TIMEOUT, 7 s. A failed
        /// write is still reported after the wait.
        /// </summary>
        public static SCommunicationError ResolveBusCollision(IPortWrapper oSerial)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);

            for (int i = 0; i < 1; i++)
            {
                if (oSerial.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { C_SERVICE_BROADCAST_NODE_ID, C_SERVICE_CMD_S0 }, 0, 2) < 0)
                {
                    iRetVal = new SCommunicationError(ECommunicationError.WRITE_TIMEOUT);
                    break;
                }
            }
            Thread.Sleep(C_WEEDING_TIMEOUT);
            return iRetVal;
        }

        /// <summary>
        /// Pauses multicast so that any unlock traffic goes unicast over the PPP IDs, then restores
        /// the previous pause state.
        /// </summary>
        public SCommunicationError PreMulticastWrite(EDataLocation EDataLocation)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            bool bTempPPPCommunication = PauseMulticastCommunication;
            try
            {
                PauseMulticastCommunication = true;
                ShowAndLogDebugMessage("PreMulticastWrite()", EDebugLevel.VERBOSE);
                iRetVal = UnlockProtectedRessourceDataLocation(EDataLocation);
            }
            finally
            {
                PauseMulticastCommunication = bTempPPPCommunication;
            }
            return iRetVal;
        }

        /// <summary>
        /// Clears the pause so this node is treated as a multicast member again, then sends the
        /// per-node XCP_ON handshake over the service channel.
        /// </summary>
        public SCommunicationError UnicastReconnect()
        {
            ShowAndLogDebugMessage("   > MulticastStateChange: UnicastReconnect()", EDebugLevel.VERBOSE);
            bool bTempPPPCommunication = this.PauseMulticastCommunication;
            try
            {
                this.PauseMulticastCommunication = false;
                return this.PreXCPConnectHookInternal();
            }
            finally
            {
                this.PauseMulticastCommunication = bTempPPPCommunication;
            }
        }

        /// <summary>
        /// Builds a one-bit mask from the service address and broadcasts XCP_ON with it three
        /// times. Only the last write result is checked. Example: service address 3 gives mask
        /// 0x08. A missing address or one of 8 or more returns COLLISION_OCCURED without sending.
        /// </summary>
        public SCommunicationError MulticastConnect()
        {
            byte bAddress = 0x00;
            int iBytesWritten = 0;
            ShowAndLogDebugMessage("   > MulticastStateChange: MulticastConnect()", EDebugLevel.VERBOSE);
            if (((int?)(ControlboxVersionInfo.ServiceAddress?[0])) < C_XCP_MAX_SLAVES)
            {
                bAddress |= (byte)(1 << ControlboxVersionInfo.ServiceAddress[0]);
                for (int i = 0; i < 3; i++)
                {
                    iBytesWritten = Serial.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { C_SERVICE_BROADCAST_NODE_ID, C_SERVICE_CMD_XCP_ON, bAddress }, 0, 3);
                }

                if (iBytesWritten < 0)
                {
                    return new SCommunicationError(ECommunicationError.WRITE_FAULT);
                }

                return new SCommunicationError(ECommunicationError.OK, iBytesWritten);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.COLLISION_OCCURED);
            }
        }

        /// <summary>
        /// Only logs; nothing is sent to the nodes.
        /// </summary>
        public SCommunicationError MulticastDisconnect()
        {
            ShowAndLogDebugMessage("   > MulticastStateChange: MulticastDisconnect()", EDebugLevel.VERBOSE);
            return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>
        /// ORs the bits of every member with a service address below 8. Members without an address
        /// or with a larger one are skipped. Example: addresses 0 and 2 give 0x05. The mask is
        /// broadcast three times even when it ends up 0.
        /// </summary>
        public SCommunicationError MulticastConnect(List<IMulticastCBDevice> lstControlBoxes)
        {
            byte bAddress = 0x00;
            int iBytesWritten = 0;
            ShowAndLogDebugMessage("   > MulticastStateChange: MulticastConnectAll()", EDebugLevel.VERBOSE);

            foreach (IMulticastCBDevice ucb in lstControlBoxes)
            {
                if (((int?)(ucb.ControlboxVersionInfo.ServiceAddress?[0])) < C_XCP_MAX_SLAVES)
                {
                    bAddress |= (byte)(1 << ucb.ControlboxVersionInfo.ServiceAddress[0]);
                }
            }

            for (int i = 0; i < 3; i++)
            {
                iBytesWritten = Serial.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { C_SERVICE_BROADCAST_NODE_ID, C_SERVICE_CMD_XCP_ON, bAddress }, 0, 3);
            }

            if (iBytesWritten < 0)
            {
                return new SCommunicationError(ECommunicationError.WRITE_FAULT);
            }

            return new SCommunicationError(ECommunicationError.OK, iBytesWritten);
        }

        public SCommunicationError MulticastDisconnect(List<IMulticastCBDevice> lstControlBoxes)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            ShowAndLogDebugMessage("   > MulticastStateChange: MulticastDisconnectAll()", EDebugLevel.VERBOSE);
            return iRetVal;
        }

        /// <summary>
        /// Tests, if the communication to the HAND_HELD is possible. Set actual com timeout to hand held timeout. After connection check set original timeout back.
        /// </summary>
        public static bool IsOnlineShared(IPortWrapper oPort, List<ControlBox> liControlBoxes)
        {
            // Pings every box in turn and continues after a failure, so the last failure decides
            // the result. The list must not be empty, because its first box is used to initialize
            // the port. Read and write timeouts are restored before returning.
            int iBytesWritten = 0;
            int iLastReadTimeout = 0, iLastWriteTimeout = 0;
            byte[] aData = new byte[6];

            if (!(oPort is ISharedPortWrapperLIN))
            {
                return false;
            }
            iLastReadTimeout = oPort.ReadTimeout; //There is no Handheld on the LIN line. Thus we have to reduce timeout and number of retries
            iLastWriteTimeout = oPort.WriteTimeout;

            SCommunicationError iRetVal = InitSerialInterface(liControlBoxes[0], oPort);

            if (iRetVal.IsError) return false;

            try
            {
                oPort.ReadTimeout = C_SERVICE_TIMEOUT;
            }
            catch (Exception)
            {
                return false;
            }

            // Every node is pinged even after a failure. A later success does not overwrite an
            // earlier failure in iRetVal.
            foreach (ControlBox oControlBox in liControlBoxes)
            {
                // Each box must have a service address, because its first byte is the ping target.
                iBytesWritten = oPort.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { oControlBox.ControlboxVersionInfo.ServiceAddress[0], C_SERVICE_CMD_PING }, 0, 2);

                if (iBytesWritten >= 0)
                {
                    iBytesWritten = oPort.Read(C_PID_SERVICE_DEVICE_REQUEST, out aData, 0, 7);

                    if (iBytesWritten >= 0 && aData.Length > 1) //DMS requires extra byte to respond to PING request. Handheld does not.
                    {
                        uint uiUniqueIDHash = BitConverter.ToUInt32(aData, 2);
                        if (aData[0] == oControlBox.ControlboxVersionInfo.ServiceAddress[0] && aData[1] == C_SERVICE_ACK && oControlBox.ControlboxVersionInfo.UniqueIDHash == uiUniqueIDHash)
                        {
                            ((ISharedPortWrapperLIN)oPort).ResetWakeUpTime();
                            if (!iRetVal.IsError) iRetVal = new SCommunicationError(ECommunicationError.OK);
                            continue;
                        }
                        else
                        {
                            iRetVal = new SCommunicationError(ECommunicationError.DEVICE_NOT_IN_NORMALMODE);
                        }
                    }
                    else
                    {
                        iRetVal = new SCommunicationError(ECommunicationError.READ_FAULT);
                    }
                }
                else
                {
                    iRetVal = new SCommunicationError(ECommunicationError.WRITE_FAULT);
                }
            }

            try
            {
                oPort.ReadTimeout = iLastReadTimeout;
                oPort.WriteTimeout = iLastWriteTimeout;
            }
            catch (Exception)
            {
                return false;
            }

            if (iRetVal.IsError)
            {
                return false;
            }

            return true;
        }



        /// <summary>
        /// Tests, if the communication to the HAND_HELD is possible. Set actual com timeout to hand held timeout. After connection check set original timeout back.
        /// </summary>
        public static bool PingNode(IPortWrapper oPort, byte[] aAddress, out bool bMultiCastActive, out byte[] aHashID)
        {
            // Pings one address with the service timeout. On ACK it returns true and copies answer
            // bytes 2 to 5 as the hash and the multicast flag from byte 6. Initialization also
            // switches the port to LIN master. The timeouts are restored before returning, and a
            // failed restore also returns false.
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.OK);
            int iBytesWritten = 0;
            int iLastReadTimeout = 0, iLastWriteTimeout = 0;
            byte[] aData = new byte[6];

            aHashID = new byte[4];
            bMultiCastActive = false;
            if (!(oPort is ISharedPortWrapperLIN))
            {
                return false;
            }
            iLastReadTimeout = oPort.ReadTimeout; //There is no Handheld on the LIN line. Thus we have to reduce timeout and number of retries
            iLastWriteTimeout = oPort.WriteTimeout;

            iRetVal = InitSerialInterface(new ControlBox(), oPort);

            if (iRetVal.IsError)
            {
                return false;
            }

            try
            {
                oPort.ReadTimeout = C_SERVICE_TIMEOUT;
            }
            catch (Exception)
            {
                return false;
            }

            iBytesWritten = oPort.Write(C_PID_SERVICE_DEVICE_SEND, new byte[] { aAddress[0], C_SERVICE_CMD_PING }, 0, 2);

            if (iBytesWritten >= 0)
            {
                // Seven bytes are requested so that byte 6, the extension flags, is included.
                iBytesWritten = oPort.Read(C_PID_SERVICE_DEVICE_REQUEST, out aData, 0, 7);

                if (iBytesWritten >= 0 && aData.Length > 1) //DMS requires extra byte to respond to PING request. Handheld does not.
                {
                    if (aData[0] == aAddress[0] && aData[1] == C_SERVICE_ACK)
                    {
                        ((ISharedPortWrapperLIN)oPort).ResetWakeUpTime();
                        Array.Copy(aData, 2, aHashID, 0, 4);
                        bMultiCastActive = (aData[6] & (byte)EServicProtoPingExtensions.isMulticastSupported) == (byte)EServicProtoPingExtensions.isMulticastSupported;
                        iRetVal = new SCommunicationError(ECommunicationError.OK);
                    }
                    else
                    {
                        iRetVal = new SCommunicationError(ECommunicationError.DEVICE_NOT_RESPONDING);
                    }
                }
                else
                {
                    iRetVal = new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
                }
            }
            else
            {
                iRetVal = new SCommunicationError(ECommunicationError.WRITE_FAULT);
            }

            try
            {
                oPort.ReadTimeout = iLastReadTimeout;
                oPort.WriteTimeout = iLastWriteTimeout;
            }
            catch (Exception)
            {
                return false;
            }

            if (iRetVal.IsError)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Sleeps only right after the written total crosses a 128-byte boundary by at most one
        /// package. Example: 130 written with a 6-byte package gives 130 % 128 = 2, so it sleeps 10
        /// ms plus the larger port timeout, 45 ms with 35 ms timeouts. Exactly 128 or 256 gives
        /// remainder 0, so there is no pause.
        /// </summary>
        static public void XCPDownloadBlockTimingShared(IPortWrapper oPort, int iBytesWritten, int iPackageSize)
        {
            int iBytesWritten128 = iBytesWritten % 128;
            int iNextBytesToTransfer = iBytesWritten128;
            if ((iBytesWritten > 128) && (iNextBytesToTransfer > 0) && (iNextBytesToTransfer <= iPackageSize))
            {
                Thread.Sleep(10 + (oPort.WriteTimeout > oPort.ReadTimeout ? oPort.WriteTimeout : oPort.ReadTimeout)); // control box need min poll delay (the pause should be read from flash file)
            }
        }
    }
}
