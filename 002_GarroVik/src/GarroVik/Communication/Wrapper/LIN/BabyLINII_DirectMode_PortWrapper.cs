/*
 * Drives a LIN adapter through the BabyLin API in three modes. UART direct mode sends and reads
 * raw bytes. Master mode builds break, sync, protected identifier, data and checksum itself. Slave
 * mode configures the adapter's monitor and reports received frames through a native callback and
 * the SlaveReceivePackage event. A static scan (GetBabyLINPorts) opens each adapter it finds,
 * lists its LIN channels as names such as "LIN3" or "LIN3:2", and fills the shared BabyLINPorts
 * table that the PortName setter and Open look up. Open must run before SwitchMode, which stops
 * the current mode and starts the new one; reads and writes then branch on the mode held in
 * ActiveLayerType. Master writes count their echoed bytes in iComCounter so the next read can skip
 * them, and most handle access takes the instance lock with a 2 second TryEnter.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Net.NetworkInformation;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;

using de.lorrezo.BLC;
using static de.lorrezo.BLC.BabyLin;

using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.LIN;
using GarroVik.Communication.LIN.Base;
using GarroVik.Communication.Utilities;
using GarroVik.Communication.Wrapper.Base;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Wrapper.LIN
{
    /// <summary>
    /// Special LIN-wrapper class for the latest BabyLIN adapters from Lipowsky.
    /// 
    /// Possible BabyLIN devices:
    /// - BabyLIN-EN
    /// - BabyLIN II
    /// - MicroLIN Pro
    /// - BabyLIN miniCAN
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class BabyLINII_DirectMode_PortWrapper : PortIdentifier, IPortWrapper, ISharedPortWrapperLIN
    {
        /// <summary>
        /// Log channel name passed to the shared logger with every message from this class.
        /// </summary>
        private static readonly string C_DEBUG_NAME = "BABYLIN_DM_PORT";
        public const string C_PORTNAME_PREFIX = "LIN";
        /// <summary>
        /// Same values as the defaults of the LowTime and PaddingTime properties.
        /// </summary>
        public const uint C_LOWTIME_us = ( 50 * 1000 );
        public const uint C_PADDINGTIME_us = 100;

        /// <summary>
        /// Text commands for the adapter's monitor mode. WriteMonitorAPI sends them as "command arg
        /// arg;", and they are used by the slave-mode methods and WakeUpMaster.
        /// </summary>
        private const string C_MONITOR_ON = "mon_on";
        private const string C_MONITOR_OFF = "mon_off";

        private const string C_MONITOR_INIT = "mon_init";                   // {<slave_resp_timeout>} {pwupSync}
        private const string C_MONITOR_SET = "mon_set";                     // {<frame_id>} {<data>}
        private const string C_MONITOR_UNSET = "mon_unset";                 // {<frame_id>}
        private const string C_MONITOR_TYPE = "mon_type";                   // 1 or 2, 2 disables UnknownID, Checksum, Parity error for slave responses
        private const string C_MONITOR_SEND = "mon_xmit";                   // Sends a Wake-Up Signal
        private const string C_MONITOR_RESET = "mon_reset";
        private const string C_MONITOR_DISFRAME = "disframe";

        /// <summary>
        /// Same value as the "0xff" argument that StopLINSlaveCommunication passes to mon_off.
        /// </summary>
        private const byte C_FITLER_ALL = 0xff;


        /// <summary>
        /// Default for AutoDisconnectBusSystem: the number of idle seconds after which PulseNeeded
        /// makes StartLINCommunication send the wake-up pulse train again.
        /// </summary>
        private const int C_AUTODISCONNECT = 5;
        /// <summary>
        /// Only reported through MaxAvailableBaudRate.
        /// </summary>
        private const int MAX_BAUDRATE = 120000;

        [Flags]
        private enum EBabyLINBusStates
        {
            Valid_CS_V1             = 0x01,
            Valid_CS_V2             = 0x02,
            Incomplet_Frame         = 0x04,
            ErrorFrame              = 0x08,
            SlaveResponse           = 0x10,
            Event_Frame             = 0x20
        }

        /// <summary>
        /// Bit flags found in BLC_jumboframe_t.frameFlags; FrameCallBack tests FrameHasError on its
        /// own bit.
        /// </summary>
        [Flags]
        private enum EBabyLINFrames
        {
            FrameHasError           = 0x01,
            FramIsEcho              = 0x02,
            TimeBaseInms            = 0x04
        }

        /// <summary>
        /// Channel type codes from BLC_channelInfo_t.type. Only LIN (0) is tested, by
        /// FindLINChannel and FindLINChannels.
        /// </summary>
        public enum EChannelType
        {
            LIN                     = 0,
            CAN_LOW                 = 1,
            CAN_HIGH                = 2,
            DEVICE                  = 99
        }

        private enum EBabyLINErrorType
        {
            ID                      = 1,
            DATA                    = 2,
            FRAMING                 = 3,
            CHECKSUM                = 4,
            DATA_TIMEOUT            = 5,
            SEQ                     = 6,
            MACRO                   = 8,
            BUSBUSY                 = 9,
            BUSOFF                  = 10,
            BUSSPEED_DIFFERS        = 11,
            KWP_ERROR               = 12,
            APPLICATION             = 13,
            RESP_LOST               = 14,
            CAN_NOERR               = 15,
            CAN                     = 16,
            DLL_ERROR               = 65535
        }

        /// <summary>
        /// Negative API result codes; only BLC_TIMEOUT and BLC_HANDLE_INVALID are compared in this
        /// class. The small codes -1, -2, -10, -98, -99, -101, -105, -255 and -666 returned by the
        /// read and write methods are produced by this class itself, not by the API.
        /// </summary>
        public enum EReturnCodes
        {
            BLC_OK                          = 0,
            BLC_PC_SIDE_ERRORS              = -100000,
            BLC_RESOURCE_ERROR              = -100001,
            BLC_HANDLE_INVALID              = -100002,
            BLC_NO_CONNECTION               = -100003,
            BLC_SERIAL_PORT_ERROR           = -100004,
            BLC_CMD_SYNTAX_ERROR            = -100005,
            BLC_NO_ANSWER                   = -100006,
            BLC_FILE_ERROR                  = -100007,
            BLC_WRONG_PARAMETER             = -100008,
            BLC_NO_DATA                     = -100009,
            BLC_NO_SDF                      = -100010,
            BLC_DP_MSG_ERROR                = -100011,
            BLC_SIGNAL_NOT_EXISTENT         = -100012,
            BLC_SIGNAL_IS_SCALAR            = -100013,
            BLC_SIGNAL_IS_ARRAY             = -100014,
            BLC_SDF_INSUFFICIENT_FIRMWARE   = -100015,
            BLC_ENCODING_NOT_EXISTENT       = -100016,
            BLC_BUFFER_TOO_SMALL            = -100017,
            BLC_NO_ANSWER_DATA              = -100018,
            BLC_ANSWER_DATA_NOT_EXISTENT    = -100019,
            BLC_NO_CHANNELS_AVAILABLE       = -100020,
            BLC_UNKNOWN_COMMAND             = -100021,
            BLC_TIMEOUT                     = -100022,
            BLC_SDF_INCOMPATIBLE            = -100023,
            BLC_DOWNLOAD_IN_PROGRESS        = -100026,
            SDF_OK                          =    0,
            SDF_HANDLE_INVALID              = -100024,
            SDF_IN_USE                      = -100025
        }

        /// <summary>
        /// Values of BLC_portInfo_t.type. The scan keeps USBSerial entries and drops Network ones.
        /// The entry built from the configured network address is added only when its type is USB,
        /// and Open uses USB to choose the larger timeout multiplier.
        /// </summary>
        public enum EPortInfoPortType
        {
            USBSerial   = 0,
            Network     = 1,
            USB         = 2
        }

        /// <summary>
        /// Taken by the PortName setter around a rescan. GetBabyLINPorts is also marked
        /// Synchronized, which on a static method locks on the type.
        /// </summary>
        static object oStaticLock = new object();
        /// <summary>
        /// Shared by every instance and rebuilt from scratch on each GetBabyLINPorts call. Keys are
        /// upper-case "LIN" plus the port number, without a channel suffix. Open also adds an entry
        /// for a port it opened by number alone.
        /// </summary>
        static Dictionary<string, BLC_portInfo_t> BabyLINPorts { get; set; } = new Dictionary<string, BLC_portInfo_t>();
        static string portNetAddressSetting = clsSettings.getConfigString(GarroVik.Communication.Properties.Settings.Default, clsSettings.ESettingsSectionGroup.ApplicationSettings, "Port_Net_Address", "169.254.0.9:2048", false);
        /// <summary>
        /// Holds the last handle opened for each port number during a scan. That handle is closed
        /// at the end of the scan but stays in the table. A later scan closes it again before
        /// reopening, and Open only checks whether the key exists to decide on a second attempt.
        /// </summary>
        static Dictionary<int, IntPtr> handleDict = new Dictionary<int, IntPtr>();

        /// <summary>
        /// internal method for any client near debuging output with definite LOG-channel and debug level with class instance
        /// </summary>
        /// <param name="s">string to log</param>
        /// <param name="iDebugLevel">debug level for log output</param>
        /// <param name="e">if Exception should be logged pass the exception, otherway pass null in this parameter </param>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            /// delegate to static pendant and pass port as object
            ShowAndLogDebugMessageStatic(s, iDebugLevel, this, e, filePath, memberName, callingLineNum);
        }

        #region Log for static definition

        /// <summary>
        /// internal method for any client near debuging output with definite LOG-channel and debug level with static port instead of instance object
        /// </summary>
        /// <param name="s">string to log</param>
        /// <param name="iDebugLevel">debug level for log output</param>
        /// <param name="e">if Exception should be logged pass the exception, otherway pass null in this parameter </param>
        /// <param name="port">identification for Log-channels</param>
        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the finished string in a Lazy so both overloads reach the shared logger in the
            // same form.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => { return s; }), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// internal method for any client near debuging output with definite LOG-channel and debug level with class instance
        /// </summary>
        /// <param name="s">string to log</param>
        /// <param name="iDebugLevel">debug level for log output</param>
        /// <param name="e">specify exception if not null</param>
        /// <param name="port">identification of log channels</param>
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            /// logging to the two Log-channels...
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => { return C_DEBUG_NAME; }), new Lazy<string>(() => { return Communication.GetThreadID(); }), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        #endregion Log for static definition

        /// <summary>
        /// internal method for any client near debuging output with definite LOG-channel and debug level
        /// </summary>
        /// <param name="s">string to log</param>
        /// <param name="iDebugLevel">debug level for log output</param>
        /// <param name="data">one dimensional data buffer to be converted to string and logged as hex values</param>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The hex dump is built inside the Lazy, so BitConverter runs only when the logger
            // reads the value. Null or empty data is printed as "null|empty".
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => { return s + " : " + (((data != null) && (data.Length != 0)) ? BitConverter.ToString(data) : ("null|empty")); }), iDebugLevel, this, null, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Stays "N/A" until PortName is given a name that the scan table knows.
        /// </summary>
        private string sPortName = "N/A";
        /// <summary>
        /// Starts at 1, so Open searches for a LIN channel only after the PortName setter stored -1
        /// for a channel suffix that was not a number.
        /// </summary>
        private int iLINchannel = 1;
        /// <summary>
        /// Set 5 seconds in the past so the first Write_BLC_DirectModeLIN finds its timeout already
        /// elapsed and waits only the minimal 1 ms.
        /// </summary>
        private DateTime dtLastSend = DateTime.Now.AddSeconds(-5);
        /// <summary>
        /// Time of the last Open or successful master read. MinValue makes PulseNeeded return true
        /// until ResetWakeUpTime has run once.
        /// </summary>
        private DateTime dtMasterPulseAvoid = DateTime.MinValue;

        /// <summary>
        /// Low length of BREAK signal
        /// </summary>
        public UInt32 LowTime { get; set; } = ( 50 * 1000 );
        /// <summary>
        /// Padding time to be added to LowTime for BREAK 
        /// </summary>
        public UInt32 PaddingTime { get; set; } = 100;

        /// <summary>
        /// disconnect BabyLIN Busystem after 5 seconds
        /// </summary>
        public int AutoDisconnectBusSystem { get; set; } = C_AUTODISCONNECT;

        /// <summary>
        /// Set by Open and cleared by Close or CloseFast. Most bus calls check ChannelHandle
        /// against IntPtr.Zero and return an error code, mostly -105, instead of passing a zero
        /// handle to the API.
        /// </summary>
        private IntPtr PortHandle { get; set; } = IntPtr.Zero;
        private IntPtr ChannelHandle { get; set; }  = IntPtr.Zero;

        /// <summary>
        /// Get/Set the COM port's BaudRate.
        /// Based on LIN specification BaudRate of 20000 is recommended. This is the default value.
        /// Please only take values between (1000, 200000)
        /// </summary>
        public int BaudRate { get; set; } = 20000;
        /// <summary>
        /// number of data bits
        /// </summary>
        public int DataBits { get; set; } = 8;
        /// <summary>
        /// Used by the char[] Read and ReadWithoutTimeout overloads to turn received bytes into
        /// characters. The char[] Write overload always uses ASCII instead.
        /// </summary>
        public Encoding Encoding { get; set; } = Encoding.ASCII;
        /// <summary>
        /// Timeout in milliseconds for waiting for read response
        /// </summary>
        public int ReadTimeout { get; set; } = 15;

        // lock for putting receive data into receive queue
        private object oSafeStuff = new object();




        // list containing all engaged filters (last added first)
        private List<byte> liFilterList = new List<byte>();

        // number of bytes written to the bus which are echoed back before the response
        private int iComCounter;

        // callback for received frames in slave mode
        private CallBackJumboFrameDelegate Test_Func2;



        #region Construction
        /// <summary>
        /// Dtor for automatical close
        /// </summary>
        ~BabyLINII_DirectMode_PortWrapper()
        {
			// Releases the native port if the object is collected while still open. Close first
			// tries to stop the active mode, so this may still send frames from the finalizer
			// thread.
			if ( IsOpen )
            {
                Close();
            }
        }
        #endregion

        /// <summary>
        /// BabyLIN firmware version (SDF and Monitor)
        /// </summary>
        public Version GetBabyLINVersion
        {
            get
            {
                // BLC_getExtendedVersion takes no handle, so this property can be read before
                // Open. The four numbers are logged and packed into a Version.
                int iMajor, iMinor, iPatch, iBuild;
                iMajor = iMinor = iPatch = iBuild = 0;
                BabyLin.BLC_getExtendedVersion( ref iMajor, ref iMinor, ref iPatch, ref iBuild );
                ShowAndLogDebugMessage( string.Format( "BabyLIN version: {0}.{1}.{2}.{3}", iMajor, iMinor, iPatch, iBuild ), EDebugLevel.INFORMATION );
                return new Version( iMajor, iMinor, iPatch, iBuild );
            }
        }

        /// <summary>
        /// version of BabyLIN .net wrapper
        /// </summary>
        public string GetAPIWrapperVersion
        {
            get
            {
                // Read from the library on each access and logged at INFORMATION level.
                string sVersion = BabyLin.GetWrapperVersion();
                ShowAndLogDebugMessage( string.Format( "BabyLIN .net Wrapper version: {0}", sVersion ), EDebugLevel.INFORMATION );
                return sVersion;
            }
        }

        /// <summary>
        /// version of BabyLIN DLL
        /// </summary>
        public string GetAPIVersion
        {
            get
            {
                string sVersion = BabyLin.BLC_getVersionString();
                ShowAndLogDebugMessage( string.Format( "BabyLIN API DLL version: {0}", sVersion ), EDebugLevel.INFORMATION );
                return sVersion;
            }
        }

        /// <summary>
        /// delivers hardware information of the connected babylin 
        /// </summary>
        public BLC_targetid_t GetBabyLINHardwareInfo
        {
            get
            {
                // Exceptions from BLC_getTargetID are swallowed. A failed call therefore yields
                // the default struct, whose serial of 0 makes GetBabyLINSerialNumber return -1.
                BLC_targetid_t TargetID = new BLC_targetid_t();
                try
                {
                    BabyLin.BLC_getTargetID(PortHandle, ref TargetID);
                }
                catch (Exception)
                {
                }
                return TargetID;
            }
        }

        /// <summary>
        /// BabyLIN serial number
        /// </summary>
        public int GetBabyLINSerialNumber
        {
            get
            {
                // Any serial of 0 or below is reported as -1.
                int iSerialNumber = GetBabyLINHardwareInfo.serial;
                return ((iSerialNumber > 0) ? iSerialNumber : -1);
            }
        }

        /// <summary>
        /// Get/Set monitor or SDF setting
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        public LIN.DataTypes.EModeSetting ModeSwitchSetting { get; set; }

        /// <summary>
        /// Set by Open to 3 for USB-type ports and to 1 otherwise. It scales the direct-mode read
        /// timeouts, the echo drain in WriteDirectMode, and the header wait in Read(aPID, ...).
        /// </summary>
        private int TimeoutMultiplier { get; set; }

        /// <summary>
        /// time needed to send a complete package in milliseconds
        /// </summary>
        public int SendPackageDuration { get; set; }

        /// <summary>
        /// returns the type of port which should be BABYLIN_II_DIRECTMODE_WRAPPER
        /// </summary>
        public override EPortType PortType
        {
            get { return EPortType.BABYLIN_II_DIRECTMODE_WRAPPER; }
        }

        /// <summary>
        /// Get/Set the name of port BabyLIN_ (with channel appended [default, when not specified during port selection is 1])
        /// </summary>
        public override string PortName
        {
            get
            {
                return sPortName;
            }
            set
            {
                // Accepts "LIN3" or "LIN3:2" in any letter case. If the whole value is not a known
                // key, the ports are rescanned under oStaticLock. A value with a channel suffix
                // never matches a key, so it triggers a rescan every time.
                if (BabyLINPorts?.ContainsKey(value.ToUpper()) == false)
                {
                    try
                    {
                        // Enter waits for the lock, so the finally block releases a lock that is
                        // held.
                        Monitor.Enter(oStaticLock);
                        GetBabyLINPorts();
                    }
                    finally
                    {
                        Monitor.Exit(oStaticLock);
                    }
                }
                // With a suffix, the name part must be in the table. The channel becomes the
                // parsed number, or -1, which makes Open search for a LIN channel. Example:
                // "lin3:2" stores "LIN3" and channel 2. An unknown name leaves both sPortName and
                // ChannelNumber unchanged.
                if (value.Contains(':'.ToString()))
                {
                    string[] sPort = value.Split(new char[] { ':' }, StringSplitOptions.RemoveEmptyEntries);
                    if (BabyLINPorts?.ContainsKey(sPort[0].ToUpper()) == true)
                    {
                        sPortName = sPort[0].ToUpper();
                        ChannelNumber = int.TryParse(sPort[1], out int tmpNumber) ? tmpNumber : -1;
                    }
                }
                else
                {
                    if (BabyLINPorts?.ContainsKey(value.ToUpper()) == true)
                    {
                        sPortName = value.ToUpper();
                    }
                }
            }
        }
        /// <summary>
        /// mode of this port
        /// </summary>
        public EPortMode ActivePortMode { get; set; }

        private BLC_portInfo_t BabyLINPort
        {
            get
            {
                // Returns a default BLC_portInfo_t for names not in the table, so BabyLINPortNr
                // then reads as 0.
                if (BabyLINPorts?.ContainsKey(PortName) == true)
                    return BabyLINPorts[PortName];
                else
                    return new BLC_portInfo_t();
            }
        }

        private int BabyLINPortNr
        {
            get
            {
                return BabyLINPort.portNr;
            }
        }

        /// <summary>
        /// channel number the BabyLIN or MicroLINPro should communicate on
        /// </summary>
        public int ChannelNumber
        {
            get { return iLINchannel; }
            private set { iLINchannel = value; }
        }

        /// <summary>
        /// true, when parent COM port is open
        /// </summary>
        public bool IsOpen { get { return bIsOpen; } }

        /// <summary>
        /// NOT IMPLEMENTED. Get/Set the communications Parity protocol. Default is None.
        /// </summary>
        public System.IO.Ports.Parity Parity { get; set; }
        /// <summary>
        /// NOT IMPLEMENTED. Get/Set the standard number of stopbits per byte. Default is one stopbit.
        /// </summary>
        ///
        public System.IO.Ports.StopBits StopBits { get; set; }

        /// <summary>
        /// NOT implemented. Gets or sets a value indicating whether the Data Terminal Ready (DTR) signal is enabled during serial communication.
        /// </summary>
        ///
        public bool DtrEnable { get; set; }
        /// <summary>
        /// NOT implemented
        /// </summary>
        public byte ParityReplace { get; set; }
        // NOT IMPLEMENTED:
        public int ReadBufferSize { get; set; }
        public int WriteBufferSize { get; set; }
        public int WriteTimeout { get; set; }
        public int BytesToRead
        {
            get
            {
                // Always 0, so callers cannot poll for pending bytes through this property.
                return 0;
            }
        }

        // INTERNAL
        [MethodImpl(MethodImplOptions.Synchronized)]
        public static List<string> GetBabyLINPorts()
        {
            // Scans the adapters, opens each usable one to count its LIN channels, and returns the
            // names a caller can assign to PortName. BabyLINPorts is replaced before the loop and
            // filled only with ports that open, so a port that fails to open during this scan
            // drops out of the table.
            bool bContained = false;
            List<string> tmpstrPorts = new List<string>();
            List<BLC_portInfo_t> liPort = GetBabyLINPortsInternal();
            BabyLINPorts = new Dictionary<string, BLC_portInfo_t>();

            foreach (BLC_portInfo_t p in liPort)
            {
                // Port name empty means port cannot be used at the moment -> ignore it
                if (!p.name.Equals(""))
                {
                    // port number must be valid
                    if (!p.portNr.Equals(""))
                    {
                        // Build a useful name like: "BabyLin_COM1"
                        string sPortName = C_PORTNAME_PREFIX + p.portNr;
                        sPortName = sPortName.ToUpper();

                        // Network-type entries are skipped, and a port name already added in this
                        // scan is handled only once.
                        if ((BabyLINPorts.ContainsKey(sPortName) == false) && (p.type != (int)EPortInfoPortType.Network))
                        {
                            // A USB-type entry is opened only if the host part of the configured
                            // address answers a ping. An address without ':', a failed ping, or
                            // any exception skips the open.
                            if (p.type == (int)EPortInfoPortType.USB)
                            {
                                try
                                {
                                    string sNetAddress = portNetAddressSetting;
                                    if (sNetAddress.Contains(":"))
                                    {
                                        Ping pingSender = new Ping();
                                        PingReply PingRep = pingSender.Send(sNetAddress.Split(new[] { ':' }, StringSplitOptions.RemoveEmptyEntries)[0]);
                                        if (PingRep.Status.ToString() == "Success")
                                        {
                                            bContained = true;
                                        }
                                        else
                                        {
                                            bContained = false;
                                        }
                                    }
                                    else
                                    {
                                        bContained = false;
                                    }
                                }
                                catch (Exception)
                                {
                                    bContained = false;
                                }
                            }
                            else
                            {
                                // Other port types are opened without a reachability check.
                                bContained = true;
                            }

                            IntPtr ipPortHandle = IntPtr.Zero;
                            if (bContained)
                            {
                                ipPortHandle = BabyLin.BLC_openPort(p);
                            }
                            // If opening fails but a handle from an earlier scan exists, that
                            // handle is closed and the port is opened again. This recovers a
                            // port that is still held.
                            if ((ipPortHandle == IntPtr.Zero) && (handleDict != null) && handleDict.ContainsKey(p.portNr))
                            {
                                ipPortHandle = handleDict[p.portNr];
                                BabyLin.BLC_close(ipPortHandle);
                                ipPortHandle = BabyLin.BLC_openPort(p);
                            }

                            // On success the fresh handle replaces any earlier one for this port
                            // number, and the port is recorded under its name before its channels
                            // are read.
                            if (ipPortHandle != IntPtr.Zero)
                            {
                                if (handleDict == null)
                                {
                                    handleDict = new Dictionary<int, IntPtr>();
                                }
                                if (handleDict.ContainsKey(p.portNr))
                                {
                                    handleDict.Remove(p.portNr);
                                }
                                handleDict.Add(p.portNr, ipPortHandle);
                                BabyLINPorts.Add(sPortName, p);

                                GetChannelCount(ipPortHandle);
                                BLC_channelInfo_t channelInfo = new BLC_channelInfo_t();
                                // Example on port 3: channel types LIN, CAN, LIN give "LIN3:0" and
                                // "LIN3:2". A single LIN channel gives just "LIN3", and so does a
                                // port with no LIN channel, because the count is then below 2.
                                List<int> lChannels = FindLINChannels(out channelInfo, ipPortHandle);
                                if (lChannels.Count < 2)
                                {
                                    tmpstrPorts.Add(sPortName);
                                }
                                else
                                {
                                    foreach (int imember in lChannels)
                                    {
                                        tmpstrPorts.Add( sPortName + ':' + imember );
                                    }
                                }
                            }
                            // The scan handle is closed again in every case, even when none was
                            // obtained, and Open later opens the port anew.
                            BabyLin.BLC_close(ipPortHandle);
                        }
                    }
                }
            }
            return tmpstrPorts;
        }

        // INTERNAL
        [MethodImpl(MethodImplOptions.Synchronized)]
        protected internal static List<BLC_portInfo_t> GetBabyLINPortsInternal()
        {
            // Collects serial-over-USB ports from the adapter scan and appends one entry built
            // from the configured network address. The array has ten slots, and all ten are walked
            // by the loop below.
            List<BLC_portInfo_t> listPorts = new List<BLC_portInfo_t>();

            int maxLen = 10; // Arraylength: Will be updated with the actual number of found ports
            BLC_portInfo_t [] BLC_portInfoTmpArray = new BLC_portInfo_t[maxLen];
            BLC_portInfo_t network_port = new BLC_portInfo_t();

            BabyLin.BLC_getBabyLinPortsTimout(BLC_portInfoTmpArray, ref maxLen, 1000);
            string sNetAddress = portNetAddressSetting;

            int success = BabyLin.BLC_convertUrl("tcp://" + sNetAddress, out network_port);

            if (network_port.type == (int)EPortInfoPortType.USB)
            {
                if(success >= 0)
                {
                    network_port.name = "Ethernet";
                }
            }

            foreach (BLC_portInfo_t p in BLC_portInfoTmpArray)
            {
                if (p.type == (int)EPortInfoPortType.USBSerial)
                {
                    listPorts.Add(p);
                }
            }

            // The entry is added whenever its type is USB, whatever the conversion returned.
            if (network_port.type == (int)EPortInfoPortType.USB )
            {
                listPorts.Add(network_port);
            }

            return listPorts;
        }

        // INTERNAL
        public string[] GetAvailablePorts()
        {
            // Each call does a full rescan, which opens and closes every adapter and may ping the
            // network address.
            return GetBabyLINPorts().ToArray();
        }

        public string[] GetPortNames()
        {
            return GetBabyLINPorts().ToArray();
        }

        private int FindLINChannel(out BLC_channelInfo_t channelInfo)
        {
            // The loop does not stop at the first match, so the highest-numbered LIN channel is
            // returned, or -1 if there is none. Example: channel types LIN, CAN, LIN return 2.
            int channelNumber = -1;
            int noOfChannels = GetChannelCount();

            channelInfo = new BLC_channelInfo_t();
            for (int i=0; i<noOfChannels; i++)
            {
                // check if channel is of type LIN
                GetChannelInfo(i, out channelInfo);
                if (channelInfo.type == (int)EChannelType.LIN)
                {
                    channelNumber = i;
                }
            }
            return channelNumber;
        }

        private static List<int> FindLINChannels(out BLC_channelInfo_t channelInfo, IntPtr tmpHandle)
        {
            // Static counterpart of FindLINChannel that works on a scan handle instead of
            // PortHandle. It returns every LIN channel index in ascending order.
            int noOfChannels = GetChannelCount(tmpHandle);
            List<int> lChannelNumbers = new List<int>();

            channelInfo = new BLC_channelInfo_t();
            for (int i = 0; i < noOfChannels; i++)
            {
                // check if channel is of type LIN
                GetChannelInfo(i, out channelInfo, tmpHandle);
                if (channelInfo.type == (int)EChannelType.LIN)
                {
                    lChannelNumbers.Add(i);
                }
            }
            return lChannelNumbers;
        }

        private static int GetChannelCount(IntPtr ipPortHandle)
        {
            return BabyLin.BLC_getChannelCount(ipPortHandle);
        }

        private static int GetChannelInfo(int channel, out BLC_channelInfo_t channelInfo, IntPtr tmpHandle)
        {
            // Asks the API for the channel handle on each call instead of caching it.
            IntPtr channelHandle = GetChannelHandle(channel, tmpHandle);
            channelInfo = new BLC_channelInfo_t();
            return BabyLin.BLC_getChannelInfo(channelHandle, ref channelInfo);
        }

        private static IntPtr GetChannelHandle(int channel, IntPtr tmpHandle)
        {
            return BabyLin.BLC_getChannelHandle(tmpHandle, channel);
        }

        // BABYLIN
        public void Open()
        {
            // Opens the port named by PortName, binds ChannelHandle to the chosen channel and
            // resets the adapter. On any failure the port stays closed with PortHandle zero;
            // errors are logged, not thrown.
            ShowAndLogDebugMessage("Open()", EDebugLevel.INFORMATION);

            try
            {
                BLC_portInfo_t p;
                bool bClone = false;
                int portNum = -1;

                // A name missing from the scan table is still accepted if it is "LIN" plus a port
                // number. Example: "LIN7" opens port number 7 under the name "COM7", and the entry
                // is added to the table only after the open succeeds.
                if (BabyLINPorts.ContainsKey(PortName))
                {
                    p = BabyLINPorts[PortName];
                    portNum = p.portNr;
                }
                else
                {
                    try
                    {
                        portNum = int.Parse(PortName.Remove(0, C_PORTNAME_PREFIX.Length));
                    }
                    catch (Exception e)
                    {
                        ShowAndLogDebugMessage("Open()", EDebugLevel.CRITICAL, e);
                        return;
                    }

                    p = new BLC_portInfo_t();
                    p.portNr = portNum;
                    p.name = "COM" + portNum;
                    bClone = true;
                }

                IntPtr tmpPortHandle = BabyLin.BLC_openPort(p);
                // If opening fails and a scan recorded this port, opening is tried once more.
                if ((tmpPortHandle == IntPtr.Zero) && (portNum >= 0) && (handleDict != null) && handleDict.ContainsKey(portNum))
                {
                    tmpPortHandle = BabyLin.BLC_openPort(p);
                }
                if (tmpPortHandle != IntPtr.Zero)
                {
                    PortHandle = tmpPortHandle;
                    int chan;

                    // ChannelNumber -1 triggers a search for the last LIN channel on the port.
                    if (ChannelNumber != -1)
                    {
                        chan = ChannelNumber;
                    }
                    else
                    {
                        GetChannelCount();
                        BLC_channelInfo_t channelInfo = new BLC_channelInfo_t();
                        chan = FindLINChannel(out channelInfo);
                    }

                    // Channel -1 leaves the port closed; channel 0 and above are used.
                    if (chan >= 0)
                    {
                        ChannelNumber = chan;

                        IntPtr channelHandle = GetChannelHandle(ChannelNumber);
                        // This choice sets how far the direct-mode timeouts are stretched for the
                        // rest of the session.
                        if (p.type == (int)EPortInfoPortType.USB)
                        {
                            // on network no jumping with cursor, but time jitter is higher
                            TimeoutMultiplier = 3;
                        }
                        else
                        {
                            // on some usb chunks of bytes are forwarded and consume timeout, thus take timeout couple times higher
                            TimeoutMultiplier = 1;
                        }
                        ChannelHandle = channelHandle;

                        // bIsOpen is set before the flush and reset, so an exception from them is
                        // caught below and sets it back to false.
                        bIsOpen = true;

                        // Pending channel data are flushed and the adapter is reset before any
                        // mode is started.
                        BabyLin.BLC_flush(ChannelHandle);
                        BabyLin.BLC_Reset(PortHandle);

                        // Starts the wake-up timer. bFirstPulse makes PulseNeeded true once, so
                        // the next StartLINCommunication sends the wake-up pulses.
                        ResetWakeUpTime();
                        bFirstPulse = true;

                        if (bClone && !BabyLINPorts.ContainsKey(PortName))
                        {
                            BabyLINPorts.Add(PortName, p);
                        }

                        CheckConnectedAdapter();
                    }
                    else
                    {
                        bIsOpen = false;
                    }
                }
                else
                {
                    bIsOpen = false;
                }
            }
            catch(Exception e)
            {
                ShowAndLogDebugMessage("Open()", EDebugLevel.CRITICAL, e);
                bIsOpen = false;
            }

            // Shared cleanup for every failure path: a handle that was opened but not kept is
            // closed here.
            if (bIsOpen == false)
            {
                if (PortHandle != IntPtr.Zero)
                {
                    BabyLin.BLC_close(PortHandle);
                }
                PortHandle = IntPtr.Zero;
            }
        }

        public int GetChannelCount()
        {
            return BabyLin.BLC_getChannelCount(PortHandle);
        }

        private int GetChannelInfo(int channel, out BLC_channelInfo_t channelInfo)
        {
            IntPtr channelHandle = GetChannelHandle(channel);
            channelInfo = new BLC_channelInfo_t();
            return BabyLin.BLC_getChannelInfo(channelHandle, ref channelInfo);
        }

        private IntPtr GetChannelHandle(int channel)
        {
            return BabyLin.BLC_getChannelHandle(PortHandle, channel);
        }

        // BABYLIN
        public void Close()
        {
            // Stops UART or master mode, then releases the native port. Only UART and LIN_Master
            // are stopped; for LIN_Slave the mode is set to None without calling
            // StopLINSlaveCommunication.
            ShowAndLogDebugMessage("Close()", EDebugLevel.INFORMATION);

            try
            {
                try
                {
                    // StopLINMaster needs the mode still set to LIN_Master, because its give-back
                    // frames go through Write, which routes by mode. The mode is cleared only
                    // after it returns.
                    if ((enBabyLINMode != LIN.DataTypes.ELINType.None) && (ChannelHandle != IntPtr.Zero))
                    {
                        switch (enBabyLINMode)
                        {
                            case LIN.DataTypes.ELINType.UART:
                                StopUARTMode();
                                break;

                            case LIN.DataTypes.ELINType.LIN_Master:
                                StopLINMaster();
                                break;
                        }
                    }
                }
                catch (Exception e)
                {
                    ShowAndLogDebugMessage("Close()", EDebugLevel.CRITICAL, e);
                }
                enBabyLINMode = LIN.DataTypes.ELINType.None;
                ActivePortMode = EPortMode.NONE;
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessage("Close()", EDebugLevel.CRITICAL, e);
            }
            finally
            {
                // The handles are released only if the instance lock is free right now. If another
                // thread holds it, the handles stay set, but bIsOpen still becomes false below.
                if (Monitor.TryEnter(this))
                {
                    try
                    {
                        if (PortHandle != IntPtr.Zero)
                        {
                            BabyLin.BLC_close(PortHandle);
                        }
                        ChannelHandle = IntPtr.Zero;
                        PortHandle = IntPtr.Zero;
                    }
                    finally
                    {
                        Monitor.Exit(this);
                    }
                }
            }
            bIsOpen = false;
        }

        internal void CloseFast()
        {
            // Clears the mode first and sends no stop frames. The adapter is reset before the port
            // is closed, and as in Close this happens only if the instance lock is free at once.
            enBabyLINMode = LIN.DataTypes.ELINType.None;
            ActivePortMode = EPortMode.NONE;
            if (Monitor.TryEnter(this))
            {
                try
                {
                    //  ( helps solving the sporadic-IOException-Bug, BabyLIN-API-Write-Call may block when disconnecting manually the device otherwise
                    if (PortHandle != IntPtr.Zero)
                    {
                        // stop communication 
                        BabyLin.BLC_Reset(PortHandle);
                    }
                    if (PortHandle != IntPtr.Zero)
                    {
                        BabyLin.BLC_close(PortHandle);
                    }
                    ChannelHandle = IntPtr.Zero;
                    PortHandle = IntPtr.Zero;
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            bIsOpen = false;
        }

        /// <summary>
        /// NOT IMPLEMENTED YET
        /// </summary>
        public void DiscardInBuffer()
        {
        }

        /// <summary>
        /// NOT IMPLEMENTED YET
        /// </summary>
        public void DiscardOutBuffer()
        {
        }

        /// <summary>
        /// Reads a number of characters from the LIN port input buffer and writes them into an array.
        /// </summary>
        /// <param name="buffer">An array of characters that is the location to write to.</param>
        /// <param name="offset">The type of read operation that is performed.</param>
        /// <param name="count">The maximum number of characters to write to the buffer.</param>
        /// <returns>bytes read, negative value on error</returns>
        public int Read(out char[] buffer, int offset, int count)
        {
            // Reads through the byte overload and decodes with Encoding. The result is offset +
            // count long, with characters placed from offset and the slots before it left as '\0'.
            // On error buffer stays empty and the code is passed through.
            buffer = new char[0];
            byte[] btbuffer = new byte[count];

            int returncode = Read(out btbuffer, offset, count);

            if (returncode >= 0)
            {
                char[] chBuffer = Encoding.GetChars(btbuffer);
                buffer = new char[offset + count];
                Array.Copy(chBuffer, 0, buffer, offset, (chBuffer.Length >= count) ? count : chBuffer.Length);
            }
            return returncode;
        }

        /// <summary>
        /// Reads a number of bytes from the LINKS port input buffer and writes them into a byte array.
        /// </summary>
        /// <param name="buffer">An array of bytes that is the location to write to.</param>
        /// <param name="offset">The zero-based byte offset in buffer at which to begin writing.</param>
        /// <param name="count">The maximum number of bytes to write to the buffer.</param>
        public int Read(out byte[] buffer, int offset, int count)
        {
            // Only UART mode reads here. LIN_Master returns -1, because master reads go through
            // the PID overload; any other mode and any exception return -255.
            buffer = new byte[count - offset];
            try
            {
                if (enBabyLINMode == LIN.DataTypes.ELINType.UART)
                {
                    return ReadDirectMode(out buffer, offset, count);
                }
                else if (enBabyLINMode == LIN.DataTypes.ELINType.LIN_Master)
                {
                    return -1;
                }

                return -255;
            }
            catch (Exception)
            {
                return -255;
            }
        }

        private int ReadDirectMode(out byte[] buffer, int offset, int count)
        {
            // Reads up to 256 bytes in one call, waiting at most ReadTimeout × TimeoutMultiplier
            // ms, then drops the echo counted in iComCounter plus offset bytes. If the lock is not
            // free within 2 s it returns 0 with an all-zero buffer.
            buffer = new byte[count - offset];
            byte[] btBuf = new byte[256];
            int returncode = 0;

            if(Monitor.TryEnter(this, 2000))
            {
                try
                {
                    if (ChannelHandle != IntPtr.Zero)
                    {
                        returncode = BabyLin.BLC_dmReadTimeout(ChannelHandle, ref btBuf, (UInt32)btBuf.Length, (UInt32)(ReadTimeout * TimeoutMultiplier));

                        ShowAndLogDebugMessage("ReadDirectMode Received:", EDebugLevel.RAW_COM, btBuf);
                        ShowAndLogDebugMessage("ReadDirectMode Error code: " + returncode.ToString() + " = " + BabyLin.BLC_getErrorString(returncode), EDebugLevel.ERROR);

                        if (returncode >= 0)
                        {
                            // Skips the pending echo before copying. Only the bytes received after
                            // the echo are copied, up to the buffer size.
                            int iCopy = Math.Max(0, Math.Min(buffer.Length, returncode - iComCounter - offset));
                            // Example: 12 bytes read, iComCounter 3, offset 0 and a buffer of 8.
                            // Copying starts at index 3 and takes min(8, 12 − 3 = 9) = 8 bytes. If
                            // only 2 bytes were read, the count clamps to 0.
                            Array.Copy(btBuf, iComCounter + offset, buffer, 0, iCopy);
                            returncode = iCopy;
                            iComCounter = 0;
                        }
                    }
                    else
                    {
                        returncode = -105;
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            return returncode;
        }

        ///  Calculate the time between Request answers and the Monitor is not able to calculate the time correctly. Thus add 10 bits between Tx and Rx
        ///  also because of jitter of biolineteenspace
        [MethodImpl(MethodImplOptions.Synchronized)]
        public int Read( byte[] aPID, out byte[] buffer, int iOffset, int count )
        {
            // Master request for a slave response. It sends break, sync and the protected
            // identifier, reads the echo plus the response, and returns count of the eight data
            // bytes. The frame must carry the right PID and, unless the read timed out, the
            // checksum over PID and all eight data bytes.
            buffer = new byte[ count - iOffset ];
            byte[] btbuffer = { 0 };
            byte[] PIDbuffer = { 0 };
            bool bTimeout = false;
            int returncode;
            byte[] btFrame = new byte[ 10 ]; // PID + 8 Byte Data + 1 Byte CSum

            double dBitTime = 1000 / (double)BaudRate;

            string strLog = "Read(): " + aPID [ 0 ].ToString( "X2" ) + " :";

            // count from 0 to 8 is accepted; 0 runs a full transaction and returns 0.
            if ( ( count < 0 ) || ( count > 8 ) )
            {
                return -10;
            }

            btbuffer = new byte[ 11 ];

            // At 20000 baud dBitTime is 0.05 ms, so the wait is (0.05 · 10 · 12 · 2 + 1) = 13 ms
            // with multiplier 1 and 39 ms with multiplier 3. It is added to ReadTimeout for the
            // read below.
            UInt32 iMasterTimeToWaitAfterHeader = (UInt32)Math.Round( ( dBitTime * 10 * ( btbuffer.Length + 1 ) * 2 + 1 ) * TimeoutMultiplier );   // time of one Data bit is 52us

            // IDs above 0x3F do not fit the 6-bit LIN identifier, whose top two bits CalcPID fills
            // with parity.
            if ( ( aPID.Length != 1 ) || ( aPID [ 0 ] > 0x3f ) )
            {
                ShowAndLogDebugMessage( strLog + "PID isn't feasible", EDebugLevel.ERROR );
                return -10;
            }

            PIDbuffer [ 0 ] = CalcPID( aPID [ 0 ] );    // Calculate the protected Identifier
            // Cleared at the start of every master read, so BusCollisionDetected describes only
            // the latest one.
            bBusCollisionDetected = false;
            // Only sync and PID are written, so the slave supplies the data. This adds 2 to
            // iComCounter, and ReadTimeout sets the pacing wait.
            returncode = Write_BLC_DirectModeLIN( PIDbuffer, ReadTimeout );
            if ( returncode < 0 )
            {
                ShowAndLogDebugMessage( strLog + "(Write_BLC_DirectModeWriteLIN)-Failed: " + returncode.ToString() + " = " + BabyLin.BLC_getErrorString( returncode ), EDebugLevel.ERROR );
                return returncode;
            }

            // The method is Synchronized on the instance, so this TryEnter re-enters a lock the
            // calling thread already holds.
            if ( !Monitor.TryEnter( this, 2000 ) )
            {
                return -666;
            }
            try
            {
                // Room for the echo (iComCounter bytes) plus 8 data bytes and the checksum. With
                // iComCounter 2 that is 11 bytes: sync, PID, 8 data bytes, checksum.
                byte [] btbufIn = new byte[ iComCounter + 9 ];
                Thread.Sleep( 0 );
                if ( ChannelHandle == IntPtr.Zero )
                {
                    return -105;
                }

                returncode = BabyLin.BLC_dmReadTimeout( ChannelHandle, ref btbufIn, (UInt32)btbufIn.Length, (UInt32)ReadTimeout + iMasterTimeToWaitAfterHeader );

                // A timeout or invalid handle is logged and noted, but the code still goes on to
                // cut out the frame. The checksum test below is then skipped.
                if ( returncode == (int)EReturnCodes.BLC_TIMEOUT )
                {
                    ShowAndLogDebugMessage( strLog + "Timeout: " + returncode.ToString() + " = " + BabyLin.BLC_getErrorString( returncode ), EDebugLevel.ERROR );
                    bTimeout = true;
                }
                else if ( returncode == (int)EReturnCodes.BLC_HANDLE_INVALID )
                {
                    ShowAndLogDebugMessage( strLog + "Handle Invalid: " + returncode.ToString() + " = " + BabyLin.BLC_getErrorString( returncode ), EDebugLevel.ERROR );
                    bTimeout = true;
                }

                try
                {
                    // The frame starts at the last echoed byte, the PID. With iComCounter 2 it is
                    // copied from index 1, bytes 1 to 10. If nothing was counted or the buffer is
                    // too short, btFrame stays all zero, and the PID test fails because CalcPID
                    // never yields 0.
                    if ( ( iComCounter > 0 ) && ( btbufIn?.Length >= ( iComCounter - 1 + btFrame.Length ) ) )
                    {
                        // Change the Buffer to size of (protected PID + Data + CSum) beginning from Offset
                        Array.Copy( btbufIn, ( iComCounter - 1 ), btFrame, 0, btFrame.Length );
                    }
                    else
                    {
                        ShowAndLogDebugMessage( strLog + "Buffer exceeded", EDebugLevel.WARNING );
                    }
                }
                catch ( Exception )
                {
                    return -99;
                }
                iComCounter = 0;
            }
            finally
            {
                Monitor.Exit( this );
            }

            // Check if the Buffer has a correct PID
            if ( btFrame [ 0 ] != CalcPID( aPID [ 0 ] ) )
            {
                ShowAndLogDebugMessage( strLog + "PID-Failed -> " + btFrame [ 0 ].ToString( "X2" ), EDebugLevel.ERROR );
                return -1;
            }
            // With a wrong checksum, any non-zero data byte sets BusCollisionDetected, while
            // all-zero data is logged as an empty frame. Both cases return -2.
            if ( !bTimeout && ( btFrame [ btFrame.Length - 1 ] != CalcLINCheckSum( btFrame ) ) )
            {
                bool bNonZeroData = false;
                for ( int i = 1; i < btFrame.Length - 1; i++ )
                {
                    if ( btFrame [ i ] != 0x00 )
                    {
                        bNonZeroData = true;
                        break;
                    }
                }
                if ( bNonZeroData )
                {
                    bBusCollisionDetected = true;
                    ShowAndLogDebugMessage( strLog + "Collision detected", EDebugLevel.WARNING );
                }
                else
                {
                    ShowAndLogDebugMessage( strLog + "Empty Frame", EDebugLevel.WARNING );
                }
                return -2;
            }
            // returncode is still the dmReadTimeout result here. A negative value is returned as
            // it is, with the zero-filled buffer created at the start.
            if ( returncode >= 0 )
            {
                buffer = new byte[ count ];
                try
                {
                    Array.Copy( btFrame, 1, buffer, 0, buffer.Length );
                }
                catch ( Exception )
                {
                    return -98;
                }
                returncode = buffer.Length;
                ShowAndLogDebugMessage( strLog, EDebugLevel.RAW_COM, buffer );
                // A good response restarts the idle timer that PulseNeeded checks.
                ResetWakeUpTime();
            }
            return returncode;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public int ReadWithoutTimeout( out byte[] buffer, int offset, int count )
        {
            // Non-blocking read with BLC_dmRead into a buffer of count bytes. Unlike
            // ReadDirectMode it does not skip the echo counted in iComCounter. It returns 0 if the
            // lock is not free within 2 s.
            buffer = new byte[ count - offset ];
            byte[] btbuffer = new byte[ count ];
            int resultcode = 0;

            if ( Monitor.TryEnter( this, 2000 ) )
            {
                try
                {
                    if ( ChannelHandle != IntPtr.Zero )
                    {
                        resultcode = BabyLin.BLC_dmRead( ChannelHandle, ref btbuffer, (UInt32)btbuffer.Length );
                        if ( resultcode >= 0 )
                        {
                            ShowAndLogDebugMessage( "ReadWithoutTimeout()", EDebugLevel.RAW_COM, btbuffer );
                            Array.Copy( btbuffer, 0, buffer, offset, ( btbuffer.Length >= count ) ? count : btbuffer.Length );
                        }
                    }
                    else
                    {
                        resultcode = -105;
                    }
                }
                finally
                {
                    Monitor.Exit( this );
                }
            }
            return resultcode;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public int ReadWithoutTimeout( out char[] buffer, int offset, int count )
        {
            // Decodes with Encoding the same way as the char[] Read overload, placing characters
            // from offset.
            buffer = new char[ 0 ];
            byte[] btbuffer = new byte[ count ];

            int returncode = ReadWithoutTimeout( out btbuffer, offset, count );

            if ( returncode >= 0 )
            {
                ShowAndLogDebugMessage( "ReadWithoutTimeout()", EDebugLevel.RAW_COM, btbuffer );

                char[] chBuffer = Encoding.GetChars( btbuffer );
                buffer = new char[ offset + count ];
                Array.Copy( chBuffer, 0, buffer, offset, ( chBuffer.Length >= count ) ? count : chBuffer.Length );
            }
            return returncode;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public byte ReadByte()
        {
            // Goes through Read, so it only yields data in UART mode. It returns 0 both for a
            // received 0x00 and when nothing or an error came back.
            byte[] buffer = new byte[ 1 ];
            try
            {
                if ( Read( out buffer, 0, 1 ) >= 1 )
                {
                    return buffer [ 0 ];
                }

                return 0;
            }
            finally
            {
                ShowAndLogDebugMessage( "ReadByte()", EDebugLevel.RAW_COM, buffer );
            }
        }

        /// <summary>
        /// (synchronized)
        /// NOT TESTED
        /// </summary>
        /// <param name="buffer"></param>
        /// <param name="offset"></param>
        /// <param name="count"></param>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public void Write(byte[] buffer, int offset, int count)
        {
            // Only UART mode sends; in LIN_Master and any other mode the bytes are dropped. The
            // copy keeps the caller's array unchanged, because WriteDirectMode reuses its buffer
            // to receive the echo.
            byte[] buf = new byte[count];
            Array.Copy(buffer, offset, buf, 0, count);

            switch(enBabyLINMode)
            {
                case LIN.DataTypes.ELINType.UART:
                    WriteDirectMode(buf, count);
                    break;
                case LIN.DataTypes.ELINType.LIN_Master:
                    // deprecated
                    break;
            }
        }

        /// <summary>
        /// (synchronized)
        /// Send aBuffer with aAdress
        /// </summary>
        /// <param name="aAddress">Address to send. Only 6Bit length</param>
        /// <param name="buffer">Buffer to Send. Only 8Byte length</param>
        /// <param name="offset"></param>
        /// <param name="count"></param>
        /// <returns>Bytes send / -255 on error</returns>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public int Write(byte[] aAddress, byte[] buffer, int offset, int count)
        {
            // aAddress must be exactly one 6-bit ID. In UART mode the ID is ignored and only the
            // data are sent. In LIN_Master mode a full frame is built, and any other mode returns
            // 0 without sending.
            int iBytesSend = 0;
            byte[] buf = new byte[count];
            try
            {
                if ((aAddress.Length != 1) || (aAddress[0] > 0x3f))
                {
                    ShowAndLogDebugMessage("WriteToAddress: PID isn't possible!", EDebugLevel.ERROR);
                    return -255;
                }

                Array.Copy(buffer, offset, buf, 0, count);

                switch (enBabyLINMode)
                {
                    case LIN.DataTypes.ELINType.UART:
                        iBytesSend = WriteDirectMode(buf, count);
                        break;
                    case LIN.DataTypes.ELINType.LIN_Master:
                        iBytesSend = WriteMonitorMaster(aAddress[0], buf);
                        break;
                }
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessage("Write()/WriteToAddress", EDebugLevel.CRITICAL, e);
                return -255;
            }
            return iBytesSend;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        private int WriteDirectMode(byte[] buffer, int count)
        {
            // Sends raw bytes, waits for them to leave the wire, then reads the same number of
            // bytes back to drain the echo, so a later ReadDirectMode sees only the answer. The
            // return value is the result of that echo read, not of the write.
            int ivalue = 0;
            UInt32 uiWaitTime = 0;
            if (Monitor.TryEnter(this, 2000))
            {

                try
                {
                    if (ChannelHandle != IntPtr.Zero)
                    {
                        ivalue = BabyLin.BLC_dmWrite(ChannelHandle, buffer, (UInt32)count);
                        // The wait is twice the time for 8 bits per byte. At 20000 baud and 10
                        // bytes that is 0.05 ms · 80 · 2 = 8 ms. The sleep waits that long, then
                        // the loop waits about 1 ms more, since dtSleepStop is taken after the
                        // sleep.
                        uiWaitTime = (UInt32)Math.Round(((1000.0 / BaudRate) * (8 * count) * 2));
                        Thread.Sleep((int)Math.Round(((1000.0 / BaudRate) * (8 * count) * 2)));

                        DateTime dtSleepStop = DateTime.Now.AddMilliseconds(uiWaitTime + 1);
                        while (dtSleepStop > DateTime.Now)
                        {
                            Thread.Sleep(2);
                        }

                        // Remove already sended bytes from buffer
                        ivalue = BabyLin.BLC_dmReadTimeout(ChannelHandle, ref buffer, (UInt32)count, (UInt32)(10 * TimeoutMultiplier));
                    }
                    else
                    {
                        ivalue = -105;
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            ShowAndLogDebugMessage("WriteDirectMode() Send to slave: iWaitTime -> " + uiWaitTime.ToString(), EDebugLevel.INFORMATION);
            ShowAndLogDebugMessage("WriteDirectMode() Send to slave:", EDebugLevel.RAW_COM, buffer);
            if (ivalue != 0)
            {
                ShowAndLogDebugMessage("WriteDirectMode: Return code: " + ivalue.ToString() + " = " + BabyLin.BLC_getErrorString(ivalue), EDebugLevel.ERROR);
            }

            return ivalue;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        private int WriteMonitorMaster(int iPID, byte[] aBuffer)
        {
            // Builds a master frame of PID, data padded with zeros to eight bytes, and checksum,
            // then sends it with break and sync. Example: ID 0x01 with data {0xFF, 0x01} gives C1
            // FF 01 00 00 00 00 00 00 and checksum 3D.
            int retval = 0;
            byte[] btbuffer = new byte[10];

            string strLog = iPID.ToString("X2") + " : ";

            // if count (payload) is above 9 byte, then increase size of buffer image
            if (aBuffer.Length > 9)
            {
                // Longer payloads get a buffer of payload + 2, so the checksum lands right after
                // the data.
                btbuffer = new byte[aBuffer.Length + 1 + 1];      // + PID + CSum
            }

            Array.Copy(aBuffer, 0, btbuffer, 1, aBuffer.Length);

            btbuffer[0] = CalcPID(iPID);                                         // Protected Identifier 
            // CalcLINCheckSum sums every byte except the last, so the empty checksum slot does not
            // count.
            btbuffer[btbuffer.Length - 1] = CalcLINCheckSum(btbuffer);           // CheckSum

            // WriteTimeout sets the pacing wait inside Write_BLC_DirectModeLIN.
            retval = Write_BLC_DirectModeLIN(btbuffer, WriteTimeout);

            ShowAndLogDebugMessage("WriteMonitorMaster() " + strLog, EDebugLevel.RAW_COM, btbuffer);
            if (retval < 0)
            {
                ShowAndLogDebugMessage("Write: Return code: " + retval.ToString() + " = " + BabyLin.BLC_getErrorString(retval), EDebugLevel.ERROR);
            }

            // This returns the payload length, or the error code when the bus write failed.
            return (retval < 0) ? retval : aBuffer.Length;
        }

        /// <summary>
        /// (synchronized)
        /// </summary>
        /// <param name="aBuffer"></param>
        /// <param name="iTimeout"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.Synchronized)]
        private int Write_BLC_DirectModeLIN(byte[] aBuffer, int iTimeout)
        {
            // Sends one LIN master transmission in direct mode: switch the driver on, send the
            // break pulse, the sync byte and aBuffer, then switch it off after a pacing wait. Each
            // step runs only if the previous one returned a non-negative code and the handle is
            // still set.
            int resultcode = 0;

            // buf (sync + aBuffer) is never sent; only its length is used, as the amount added to
            // iComCounter at the end.
            byte[] buf = new byte[1 + aBuffer.Length];

            // add one byte to break pattern which is send by API
            double Tbit = (1000.0 * 1000.0) / BaudRate;
            // Tbit is in microseconds. At 20000 baud it is 50 µs, giving a 650 µs break (13 bits)
            // and a 50 µs delimiter.
            UInt32 breaktime = (UInt32)Math.Round(13 * Tbit);
            UInt32 delimitertime = (UInt32)Math.Round(1 * Tbit);

            const byte bSynchByte = 0x55;

            buf[0] = bSynchByte;
            Array.Copy(aBuffer, 0, buf, 1, aBuffer.Length);

            // Returns -666 without touching the bus if the lock is not free within 2 s.
            if (Monitor.TryEnter(this, 2000))
            {
                try
                {
                    if (ChannelHandle != IntPtr.Zero)
                    {
                        resultcode = BabyLin.BLC_dmPrepare(ChannelHandle, 1);                                           // Switch Master on
                        if ((ChannelHandle != IntPtr.Zero) && (resultcode >= 0))
                        {
                            resultcode = BabyLin.BLC_dmPulse(ChannelHandle, breaktime, delimitertime);                            // Send Break
                            if ((ChannelHandle != IntPtr.Zero) && (resultcode >= 0))
                            {
                                resultcode = BabyLin.BLC_dmWrite(ChannelHandle, new byte[] { bSynchByte }, 1);                     // Write Sync
                                if ((ChannelHandle != IntPtr.Zero) && (resultcode >= 0))
                                {
                                    resultcode = BabyLin.BLC_dmWrite(ChannelHandle, aBuffer, (UInt32)aBuffer.Length);             // write data
                                    if ((ChannelHandle != IntPtr.Zero) && (resultcode < 0))
                                    {
                                        ShowAndLogDebugMessage("Write_BLC_DirectModeWriteLIN - Write: Data " + resultcode.ToString() + " = " + BabyLin.BLC_getErrorString(resultcode), EDebugLevel.ERROR);
                                    }
                                }
                                else
                                {
                                    ShowAndLogDebugMessage("Write_BLC_DirectModeWriteLIN - Write: Sync " + resultcode.ToString() + " = " + BabyLin.BLC_getErrorString(resultcode), EDebugLevel.ERROR);
                                }
                            }
                            else
                            {
                                ShowAndLogDebugMessage("Write_BLC_DirectModeWriteLIN - Pulse: " + resultcode.ToString() + " = " + BabyLin.BLC_getErrorString(resultcode), EDebugLevel.ERROR);
                            }
                        }
                        else
                        {
                            ShowAndLogDebugMessage("Write_BLC_DirectModeWriteLIN - Prepare On: " + resultcode.ToString() + " = " + BabyLin.BLC_getErrorString(resultcode), EDebugLevel.ERROR);
                        }
                    }
                    else
                    {
                        ShowAndLogDebugMessage("ChannelHandle = IntPtr.Zero", EDebugLevel.ERROR);
                        resultcode = -101;
                    }
                }
                catch (Exception Ex)
                {
                    ShowAndLogDebugMessage("Write_BLC_DirectModeLIN()", EDebugLevel.CRITICAL, Ex);
                    resultcode = -99;
                }
                finally
                {
                    // iTimeout is measured from the end of the previous transmission. Example with
                    // iTimeout 15: if that ended 5 ms ago, iSleepTime = 15 − (5 − 1) = 11 and the
                    // loop waits 12 ms. If 15 ms or more have passed, it waits 1 ms.
                    TimeSpan tsLastSend = DateTime.Now - dtLastSend;
                    double dLastSendTime = Math.Ceiling(tsLastSend.TotalMilliseconds);
                    int iSleepTime = 0;
                    if (((int)Math.Round(dLastSendTime)) < iTimeout)
                    {
                        iSleepTime = iTimeout - ((int)Math.Round(dLastSendTime) - 1);
                    }

                    DateTime dtSleepStop = DateTime.Now.AddMilliseconds(iSleepTime + 1);
                    ShowAndLogDebugMessage("LastSendTime -> " + dLastSendTime.ToString() + " SleepTime -> " + iSleepTime.ToString() + " Timeout -> " + iTimeout.ToString() + " Multi: " + TimeoutMultiplier.ToString(), EDebugLevel.INFORMATION);
                    while (dtSleepStop > DateTime.Now)
                    {
                        Thread.Sleep(1);
                    }

                    // Switch off master. Its result is returned only when every step before it
                    // succeeded, so a failed pulse, sync or data write keeps its own code.
                    int prepareOffResult = 0;
                    if (ChannelHandle != IntPtr.Zero)
                    {
                        prepareOffResult = BabyLin.BLC_dmPrepare(ChannelHandle, 0);
                        if (resultcode >= 0)
                        {
                            resultcode = prepareOffResult;
                        }
                    }

                    // Stamped after the driver is switched off, so the next call's pacing is
                    // measured from here.
                    dtLastSend = DateTime.Now;
                    if (prepareOffResult < 0)
                    {
                        ShowAndLogDebugMessage("Write_BLC_DirectModeWriteLIN - Prepare Off: " + prepareOffResult.ToString() + " = " + BabyLin.BLC_getErrorString(prepareOffResult), EDebugLevel.ERROR);
                    }

                    // Counted even when a step failed, so the next read still skips that many
                    // bytes.
                    iComCounter += buf.Length;
                    Monitor.Exit(this);
                }
            }
            else
            {
                resultcode = -666;
            }
            return resultcode;
        }

        /// <summary>
        /// (synchronized)
        /// </summary>
        /// <param name="buffer"></param>
        /// <param name="offset"></param>
        /// <param name="count"></param>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public void Write(char[] buffer, int offset, int count)
        {
            // Always ASCII-encodes the whole array, ignoring the Encoding property, and forwards
            // the full byte length together with the given offset.
            byte[] btBuffer = Encoding.ASCII.GetBytes(buffer);
            Write(btBuffer, offset, btBuffer.Length);
        }

        /// <summary>
        /// (synchronized)
        /// </summary>
        /// <param name="WriteBuffer"></param>
        /// <param name="WriteOffset"></param>
        /// <param name="WriteCount"></param>
        /// <param name="ReadBuffer"></param>
        /// <param name="ReadOffset"></param>
        /// <param name="ReadCount"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public int TransferData(byte[] WriteBuffer, int WriteOffset, int WriteCount, out byte[] ReadBuffer, int ReadOffset, int ReadCount)
        {
            // Only UART mode writes and then reads. Master and any other mode return -1 with a
            // zero-filled buffer.
            ReadBuffer = new byte[ReadCount - ReadOffset];
            int returncode;
            switch (enBabyLINMode)
            {
                case LIN.DataTypes.ELINType.UART:
                    Write(WriteBuffer, WriteOffset, WriteCount);
                    returncode = Read(out ReadBuffer, ReadOffset, ReadCount);
                    break;

                case LIN.DataTypes.ELINType.LIN_Master:
                    returncode = -1;
                    break;

                default:
                    returncode = -1;
                    break;
            }
            return returncode;
        }

        // since internal buffer has been removed this method has become obsolete
        // maybe some devices may need it -> see API for reference
        public void ForceInstantSend()
        {
        }

        /// <summary>
        /// Get/Access to LIN-layer
        /// </summary>
        public LIN.DataTypes.ELINType ActiveLayerType { get; set; }
        /// <summary>
        /// Private alias of ActiveLayerType. Setting ActiveLayerType from outside changes how Read,
        /// Write and Close behave, without starting or stopping anything.
        /// </summary>
        private LIN.DataTypes.ELINType enBabyLINMode
        {
            get
            {
                return ActiveLayerType;
            }
            set
            {
                ActiveLayerType = value;
            }
        }

        private bool bIsOpen;

        /// <summary>
        /// Collision occurs when two or more node attempt to occupy the bus at the same time
        /// </summary>
        public bool BusCollisionDetected
        {
            get { return bBusCollisionDetected; }
        }

        /// <summary>
        /// returns maximum possible baudrate
        /// </summary>
        public int MaxAvailableBaudRate { get { return MAX_BAUDRATE; } }


        /// <summary>
        /// Set by Open and cleared by every PulseNeeded call, so it forces at most one wake-up
        /// pulse train per Open.
        /// </summary>
        private bool bFirstPulse = false;

        private bool bBusCollisionDetected = false;



        /// <summary>
        /// Possible transition combinations to choose from: (this is the main method for changing between available communication modes)
        /// - NONE -> UART (direct mode)
        /// - NONE -> LIN_Slave
        /// - NONE -> LIN_Master
        /// </summary>
        public GarroVik.Communication.Base.DataTypes.SCommunicationError SwitchMode( LIN.DataTypes.ELINType enNewBabyLINMode )
        {
            // Stops the current mode only when it differs from the requested one, so asking for
            // the active mode starts it again without a stop. A failed stop returns at once and
            // keeps the old mode. The new mode is recorded in the finally block only when tmpError
            // holds no error.
            GarroVik.Communication.Base.DataTypes.SCommunicationError tmpError = new GarroVik.Communication.Base.DataTypes.SCommunicationError( ECommunicationError.NO_COM_ERROR );
            try
            {
                if ( enBabyLINMode != enNewBabyLINMode )
                {
                    ShowAndLogDebugMessage("SwitchMode(): " + enNewBabyLINMode.ToString(), EDebugLevel.INFORMATION);
                    switch ( enBabyLINMode )
                    {
                        case LIN.DataTypes.ELINType.None:
                            tmpError = new SCommunicationError( ECommunicationError.NO_COM_ERROR );
                            break;

                        case LIN.DataTypes.ELINType.UART:
                            tmpError = StopUARTMode();
                            break;

                        case LIN.DataTypes.ELINType.LIN_Master:
                            tmpError = StopLINMaster();
                            break;

                        case LIN.DataTypes.ELINType.LIN_Slave:
                            tmpError = StopLINSlaveCommunication();
                            break;
                    }
                    if ( tmpError.IsError ) return tmpError;
                }

                switch ( enNewBabyLINMode )
                {
                    // Asking for None stops the old mode and returns CMD_NOT_EXEC. tmpError still
                    // holds the successful stop result, so the finally block records None.
                    case LIN.DataTypes.ELINType.None:
                        return new SCommunicationError( ECommunicationError.CMD_NOT_EXEC );
                    case LIN.DataTypes.ELINType.UART:
                        tmpError = StartUARTMode();
                        break;

                    case LIN.DataTypes.ELINType.LIN_Master:
                        tmpError = StartLINCommunication();
                        break;

                    case LIN.DataTypes.ELINType.LIN_Slave:
                        tmpError = StartLINSlaveCommunication();
                        break;
                }
            }
            finally
            {
                if ( tmpError.IsError == false )
                {
                    enBabyLINMode = enNewBabyLINMode;
                }
            }
            return tmpError;
        }

        /// <summary>
        /// NOT IMPLEMENTED YET
        /// </summary>
        /// <param name="oSerial"></param>
        /// <param name="enEnum"></param>
        /// <returns>error = NOT IMPLEMENTED</returns>
        public SCommunicationError SwitchHSMode(IPortWrapper oSerial, Enum enEnum)
        {
            return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
        }

        /// <summary>
        /// Starts the UART communication with the device
        /// </summary>
        /// <returns>true = communication is active</returns>
        private SCommunicationError StartUARTMode()
        {
            // Any parity other than None is refused before the adapter is touched. dmStart is
            // called without the instance lock, and ClearBuffers runs even after a failed start.
            SCommunicationError comError = new SCommunicationError( ECommunicationError.NO_COM_ERROR );
            ShowAndLogDebugMessage("StartUARTMode()", EDebugLevel.VERBOSE);

            if (Parity != 0)
            {
                return new SCommunicationError(ECommunicationError.CMD_NOT_EXEC);
            }

            if (ChannelHandle != IntPtr.Zero)
            {
                if (BabyLin.BLC_dmStart(ChannelHandle, BaudRate, 0, 0, 0) < 0)
                {
                    comError = new SCommunicationError(ECommunicationError.IO_EXCEPTION);
                }
            }
            else
            {
                comError = new SCommunicationError(ECommunicationError.SERIAL_PORT_NULL);
            }

            ClearBuffers();

            return comError;
        }

        /// <summary>
        /// Stops the hardware communication completely.
        /// This stops all communication such as slave or master emulation, as well as the UART mode 
        /// </summary>
        /// <returns>true if no error occurs during call.</returns>
        private SCommunicationError StopUARTMode()
        {
            // Ends direct mode on the channel with BLC_dmStop, both for UART and, through
            // StopLINMaster, for master mode. A lock timeout is reported as SERIAL_PORT_NULL.
            SCommunicationError comError = new SCommunicationError(ECommunicationError.NO_COM_ERROR);
            ShowAndLogDebugMessage("StopUARTMode()", EDebugLevel.VERBOSE);

            if (Monitor.TryEnter(this, 2000))
            {
                try
                {
                    if (ChannelHandle != IntPtr.Zero)
                    {
                        if (BabyLin.BLC_dmStop(ChannelHandle) < 0)
                        {
                            comError = new SCommunicationError(ECommunicationError.IO_EXCEPTION);
                        }
                    }
                    else
                    {
                        comError = new SCommunicationError(ECommunicationError.SERIAL_PORT_NULL);
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            else
            {
                return new SCommunicationError(ECommunicationError.SERIAL_PORT_NULL);
            }

            return comError;
        }

        /// <summary>
        /// Starts the LIN port in master mode
        /// After calling this method the bus is in service X state
        /// </summary>
        /// <returns>true if no error occurs during call.</returns>
        public SCommunicationError StartLINCommunication()
        {
            // Starts direct mode at BaudRate, sets the report configuration, wakes the bus when
            // needed, then sends the service-mode frame. Both timeouts are lowered to 20 ms only
            // for the wake-up part and restored in the finally block.
            SCommunicationError comError = new SCommunicationError( ECommunicationError.NO_COM_ERROR );

            int retval = 0;

            int iTimoutOld = ReadTimeout;
            int iWriteTimeOld = WriteTimeout;

            // If the lock is not free within 2 s, retval stays 0 and the rest goes on as if the
            // start had succeeded.
            if (Monitor.TryEnter(this,2000))
            {
                ShowAndLogDebugMessage("StartLINCommunication()", EDebugLevel.VERBOSE);
                try
                {
                    if ( ChannelHandle != IntPtr.Zero )
                    {
                        retval = BabyLin.BLC_dmStart(ChannelHandle, BaudRate, 0, 0, 0);
                        retval = BabyLin.BLC_dmReportConfig(ChannelHandle, 10, 8); //set 10bit after break until report
                    }
                    else
                    {
                        retval = -105;
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            try
            {
                ReadTimeout = 20;
                WriteTimeout = 20;

                // PulseNeeded runs before the production-mode test, so it clears bFirstPulse even
                // when no pulse is sent. With retval < 0 it is not called at all.
                if ( ( retval >= 0 ) && PulseNeeded() && ( ModeSwitchSetting != global::GarroVik.Communication.Wrapper.LIN.DataTypes.EModeSetting.ProductionMode ) )
                {
                    // Wake up signal
                    if ( Monitor.TryEnter( this, 2000 ) )
                    {
                        try
                        {
                            if ( ChannelHandle != IntPtr.Zero )
                            {
                                // The results of the driver switches and pulses are not checked;
                                // retval still holds the earlier start result when it is logged
                                // below.
                                BabyLin.BLC_dmPrepare( ChannelHandle, 1 );
                                BabyLin.BLC_dmPulse( ChannelHandle, 1 * 1000, 20 * 1000 ); // 1ms low, delimiter 20ms
                                for ( int Loop = 0; Loop < 20; Loop++ )
                                {
                                    BabyLin.BLC_dmPulse( ChannelHandle, 5 * 1000, 1 ); // 5ms low, delimiter 1us ~ 100dbit (space)
                                }
                                BabyLin.BLC_dmPrepare( ChannelHandle, 0 );
                                ShowAndLogDebugMessage( BabyLin.BLC_getErrorString( retval ), EDebugLevel.INFORMATION );

                                // Configuration of BabyLIN device for LIN 1.3 and LIN 2.x
                                DateTime dtSleepStop = DateTime.Now.AddMilliseconds( 120 );
                                while ( dtSleepStop > DateTime.Now )
                                {
                                    Thread.Sleep( 1 );
                                }

                                // Direct mode is started again after the pulses with the same baud
                                // rate and report settings.
                                retval = BabyLin.BLC_dmStart( ChannelHandle, BaudRate, 0, 0, 0 );
                                retval = BabyLin.BLC_dmReportConfig( ChannelHandle, 10, 8 );
                            }
                            else
                            {
                                retval = -105;
                            }
                        }
                        finally
                        {
                            Monitor.Exit( this );
                        }
                    }
                    // Eight service-mode frames are sent with the 20 ms write timeout. Only the
                    // last result is kept in comError, and the call after the finally block
                    // overwrites it.
                    for ( int i = 0; i < 8; i++ )
                    {
                        comError = EnterServiceMode();
                    }
                }

                ShowAndLogDebugMessage("StartMonitorMaster -> " + retval.ToString() + " = " + BabyLin.BLC_getErrorString(retval) + " with BaudRate: " + BaudRate.ToString(), EDebugLevel.ERROR);
            }
            finally
            {
                ReadTimeout = iTimoutOld;
                WriteTimeout = iWriteTimeOld;
            }

            // Sending "Go to service mode stream"
            comError = EnterServiceMode();
            // Drains the echoes of the frames above and sets iComCounter back to 0.
            ClearBuffers();

            if (comError.IsError)
            {
                // The inner error is kept as the cause of the IO_EXCEPTION.
                comError = new SCommunicationError(ECommunicationError.IO_EXCEPTION, comError);
            }
            return comError;
        }

        /// <summary>
        /// Set Baudrate to defined value again (will also reset interface) 
        /// commands [monstop, monstart, reportconfig]
        /// returns SCommunicationError.NoError if successfull, else error with specific return information
        /// </summary>
        public SCommunicationError ResetBaudRate()
        {
            // Restarts direct mode in three steps, stop, start and report config; each failure
            // returns WRONG_DATA_ERROR at once. Changing BaudRate alone only changes the timing
            // math; the adapter gets the new rate at the next dmStart, which this method issues.
            SCommunicationError tmpError = new SCommunicationError(ECommunicationError.NO_COM_ERROR);

            if (Monitor.TryEnter(this, 2000))
            {
                try
                {
                    if (ChannelHandle != IntPtr.Zero)
                    {
                        if (BabyLin.BLC_dmStop(ChannelHandle) < 0)
                        {
                            tmpError = new SCommunicationError(ECommunicationError.WRONG_DATA_ERROR);
                        }
                        if (tmpError.IsError)
                        {
                            return tmpError;
                        }

                        if (BabyLin.BLC_dmStart(ChannelHandle, BaudRate, 0, 0, 0) < 0)
                        {
                            tmpError = new SCommunicationError(ECommunicationError.WRONG_DATA_ERROR);
                        }
                        if (tmpError.IsError)
                        {
                            return tmpError;
                        }

                        if (BabyLin.BLC_dmReportConfig(ChannelHandle, 10, 8) < 0)
                        {
                            tmpError = new SCommunicationError(ECommunicationError.WRONG_DATA_ERROR);
                        }
                    }
                    else
                    {
                        tmpError = new SCommunicationError(ECommunicationError.SERIAL_PORT_NULL);
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            else
            {
                return new SCommunicationError(ECommunicationError.SERIAL_PORT_NULL);
            }
            return tmpError;
        }

        /// <summary>
        /// Stops the master communication. 
        /// No call of StopUARTMode() is necessary after that.
        /// </summary>
        /// <returns>true if no error occurs during call.</returns>
        private SCommunicationError StopLINMaster()
        {
            // The give-back frames are sent while the mode is still LIN_Master, before direct mode
            // is stopped.
            GiveBackMaster();
            return StopUARTMode();
        }

        private SCommunicationError GiveBackMaster()
        {
            // Sends the frame three times through Write, which builds a master frame only in
            // LIN_Master mode. Write results are ignored, and no error is ever returned.
            for ( int Loop = 0; Loop < 3; Loop++ )
            {
                Write( GarroVik.Communication.LIN.Base.UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, new byte[] { 0xff, 0x01 }, 0, 2 ); // Give-Back-Master_Request-Frame
            }
            // 50 ms pause after the frames, before the caller stops direct mode.
            Thread.Sleep( 50 );

            return new SCommunicationError( ECommunicationError.NO_COM_ERROR );
        }

        public void ResetWakeUpTime()
        {
            // Called by Open and after each successful master read; writes alone do not restart
            // the timer.
            dtMasterPulseAvoid = DateTime.Now;
        }

        private Boolean PulseNeeded()
        {
            // Example with AutoDisconnectBusSystem 5: a last ResetWakeUpTime 6 s ago returns true,
            // and 3 s ago returns false unless bFirstPulse is set. bFirstPulse is cleared on every
            // call.
            Boolean bIsNeeded = (DateTime.Now - dtMasterPulseAvoid).TotalSeconds > AutoDisconnectBusSystem || bFirstPulse;
            bFirstPulse = false;
            return bIsNeeded;
        }

        public void ClearBuffers()
        {
            // Reads and discards 64-byte chunks with a 20 ms timeout until a read returns 0 or an
            // error, or 2 s have passed. It runs without the instance lock. Example: chunks of 64
            // and 12 bytes, then a timeout, end the loop after three reads.
            int iTmpRetVal = 1;
            byte[] aBuffer;
            DateTime dtStarted = DateTime.Now;

            while ((iTmpRetVal > 0) && ((DateTime.Now - dtStarted).TotalMilliseconds < 2000))
            {
                aBuffer = new byte[64];
                if (ChannelHandle != IntPtr.Zero)
                {
                    iTmpRetVal = BabyLin.BLC_dmReadTimeout(ChannelHandle, ref aBuffer, (UInt32)64, 20);
                }
                else
                {
                    iTmpRetVal = -105;
                }
                if (iTmpRetVal < 0)
                {
                    ShowAndLogDebugMessage("ClearBuffers()", EDebugLevel.RAW_COM, aBuffer);
                    if (iTmpRetVal == (int)EReturnCodes.BLC_TIMEOUT)
                    {
                        ShowAndLogDebugMessage("ClearBuffers: Return code: " + "Timeout ignored (BabyLIN)", EDebugLevel.ERROR);
                    }
                    else
                    {
                        ShowAndLogDebugMessage("ClearBuffers: Return code: " + iTmpRetVal.ToString() + " = " + BabyLin.BLC_getErrorString(iTmpRetVal), EDebugLevel.ERROR);
                    }
                }
            }

            // After a timeout there is a 5 ms pause before the echo counter is cleared.
            if (iTmpRetVal == (int)EReturnCodes.BLC_TIMEOUT)
            {
                Thread.Sleep(5);
            }
            if (Monitor.TryEnter(this, 2000))
            {
                try
                {
                    // Cleared only if the lock is obtained within 2 s; otherwise the old echo
                    // count stays for the next read.
                    iComCounter = 0;
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Sets timeout for LIN Port (BabyLIN special, emulates INTelligent serial interface);
        /// 
        /// CAUTION: Communication must be stopped (use StopUARTMode()) before changing timeout, if this should 
        /// not be used, please set timeout of 35 for sending command, then you can set timeout using this method.
        /// 
        /// timeout in seconds and the number of tries. for switching off call 
        /// SetCommunicationTimeout( 0 ) -> disables timeout in fact, could technically be called directly, but implementation
        /// relies on shutting down any communication before
        /// </summary>
        public SCommunicationError SetCommunicationTimeout( int iSeconds )
        {
            // Sends {0xFF, 0x06, seconds} three times to the service ID through Write. Both
            // timeouts are 35 ms for the duration and restored afterwards. Values above 255 are
            // refused, while negative ones are cast to a byte, so -1 becomes 0xFF. Outside UART
            // and LIN_Master, Write returns 0 and this reports success without sending.
            SCommunicationError comError = new SCommunicationError( ECommunicationError.NO_COM_ERROR );
            int iOldBaudrate = WriteTimeout;
            int iOldWriteBaudrate = ReadTimeout;

            try
            {
                WriteTimeout = 35;
                ReadTimeout = 35;
                if ( iSeconds > byte.MaxValue )
                {
                    return new SCommunicationError( ECommunicationError.BAD_PARAMETER );
                }
                for ( int iLoopCounter = 0; iLoopCounter < 3; iLoopCounter++ )
                {
                    byte[] aBuffer = new byte[] { 0xFF, 0x06, (Byte)(iSeconds) };
                    if (Write(GarroVik.Communication.LIN.Base.UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, aBuffer, 0, aBuffer.Length) < 0)
                    {
                        return new SCommunicationError( ECommunicationError.WRONG_DATA_ERROR );
                    }
                }
            }
            finally
            {
                WriteTimeout = iOldBaudrate;
                ReadTimeout = iOldWriteBaudrate;
            }
            return comError;
        }

        /// <returns>operation success</returns>
        public SCommunicationError EnterServiceMode()
        {
            // Builds the 10-byte frame of PID, 0xFF, 0x02, six zeros and checksum. It is sent
            // straight through Write_BLC_DirectModeLIN, so it goes out whatever the current mode
            // is.
            int retval;
            byte[] frame = new byte[] { 0xFF, 0x02 };

            byte[] aBuffer = new byte[10];
            aBuffer[0] = CalcPID(GarroVik.Communication.LIN.Base.UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND[0]);
            aBuffer[1] = frame[0];
            aBuffer[2] = frame[1];
            aBuffer[aBuffer.Length - 1] = CalcLINCheckSum(aBuffer);

            retval = Write_BLC_DirectModeLIN(aBuffer, WriteTimeout);

            ShowAndLogDebugMessage("EnterServiceMode() " + retval.ToString(), EDebugLevel.RAW_COM, aBuffer);
            if (retval < 0)
            {
                return new SCommunicationError(ECommunicationError.WRONG_DATA_ERROR, retval);
            }

            return new SCommunicationError(ECommunicationError.NO_COM_ERROR, retval);
        }

        // Helper-Methods
        public int CheckConnectedAdapter()
        {
            return 0;   // not supported by API, thus all devices can be used
        }

        #region utils
        private byte CalcLINCheckSum(byte[] aPackage)
        {
            // Sums every byte except the last, folding each carry above 0xFF back into the low
            // byte, and returns the inverted sum; the PID in byte 0 is included. Example: C1, 80,
            // 90 plus a checksum slot: C1 + 80 = 0x141 → 0x42, + 90 = 0xD2, inverted 0x2D.
            UInt32 i = 0;
            for (int iIndex = 0; iIndex < (aPackage.Length - 1); iIndex++)
            {
                i = i + (UInt32)aPackage[iIndex];
                if (i >= 0x100)
                {
                    Byte Tmp = (Byte)((i & 0xFF00) >> 8);
                    i = (i & 0xFF) + Tmp;
                    if (i == 0x100)
                    {
                        i = 0x01;
                    }
                }
            }
            i = ~i;
            return (Byte)(i);
        }

        private byte CalcPID(int iPID)
        {
            // Calculate Parity
            bool p0 = ((Byte)(iPID & 0x01) == 0x01);
            bool p1 = ((Byte)(iPID & 0x02) >> 1 == 0x01);
            bool p2 = ((Byte)(iPID & 0x04) >> 2 == 0x01);
            bool p3 = ((Byte)(iPID & 0x08) >> 3 == 0x01);
            bool p4 = ((Byte)(iPID & 0x10) >> 4 == 0x01);
            bool p5 = ((Byte)(iPID & 0x20) >> 5 == 0x01);
            // Bit 6 is the XOR of ID bits 0, 1, 2 and 4. Bit 7 is set when bits 1, 3, 4 and 5 have
            // even parity. Example: ID 0x01 gives 0x80 | 0x40 | 0x01 = 0xC1, while ID 0x3C has
            // both parity bits 0 and stays 0x3C. Bits of iPID above bit 5 are not masked.
            bool p01 = p0 ^ p1 ^ p2 ^ p4;
            bool p001 = p1 ^ p3 ^ p4;
            return (Byte)(((p001 == p5) ? (Byte)0x80 : (Byte)0x00) | ((p01) ? (Byte)0x40 : (Byte)0x00) | (Byte)iPID);
        }
        #endregion utils

        #region Communication_Methods
        private int WriteMonitorAPI(string sCMD, string sOption = "", string sAdditionalInfo = "")
        {
            int retval;
            // Example: ("mon_on", "0x1A", "1") builds "mon_on 0x1A 1;" and ("mon_reset") builds
            // "mon_reset;". ChannelHandle is not checked, and each command is followed by a 5 ms
            // pause.
            string sCommand = sCMD + ((sOption.Equals(string.Empty)) ? "" : " ") + sOption + ((sAdditionalInfo.Equals(string.Empty)) ? "" : " ") + sAdditionalInfo + ";";
            retval = BabyLin.BLC_sendCommand(ChannelHandle, sCommand);
            Thread.Sleep(5);
            if (retval < 0)
            {
                ShowAndLogDebugMessage("SendCommandBLC command failed: " + sCommand + ":  " + BabyLin.BLC_getErrorString(retval), EDebugLevel.ERROR);
            }
            else
            {
                ShowAndLogDebugMessage("SendCommandBLC command done: " + sCommand, EDebugLevel.VERBOSE);
            }
            return retval;
        }

        private void FrameCallBack(IntPtr handle, BLC_jumboframe_t frame)
        {
            bool bLocked = false;
            try
            {
                // Handlers of SlaveReceivePackage run inside this lock on the callback's thread.
                // Frames arriving on other threads meanwhile are dropped by the zero-wait
                // TryEnter.
                Monitor.TryEnter(oSafeStuff, ref bLocked);
                if(bLocked)
                {
                    byte[] aBytes = null;

                    // A frame flagged as having an error, or a frame with no data, is passed on as
                    // an empty payload. The error flag is tested on its own, so combined flags
                    // are also caught.
                    if ((frame.lenOfData < 1) || ((frame.frameFlags & (int)EBabyLINFrames.FrameHasError) != 0))
                    {
                        aBytes = new byte[0];
                    }
                    else
                    {
                        aBytes = new byte[frame.lenOfData];
                        Array.Copy(frame.frameData, 0, aBytes, 0, frame.lenOfData);

                        ShowAndLogDebugMessage("FrameCallBack(): Received PID: " + String.Format("{0:X2}", (Byte)frame.frameId) + " ", EDebugLevel.RAW_COM, aBytes);
                    }

                    if (SlaveReceivePackage != null)
                    {
                        // The timestamp is taken when this method runs, not from the frame.
                        SlaveReceivePackage(this, new LINEventArgs((Byte)frame.frameId, DateTime.Now, aBytes));
                    }
                }
                return;
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessage("FrameCallBack()", EDebugLevel.CRITICAL, e);
                return;
            }
            finally
            {
                if (bLocked)
                {
                    Monitor.Exit(oSafeStuff);
                }
            }
        }
        #endregion Communication_Methods

        #region SLAVE_Mode
        public event EventHandler<LINEventArgs> SlaveReceivePackage;
        public GarroVik.Communication.Base.DataTypes.SCommunicationError StartLINSlaveCommunication()
        {
            int retval = 0;
            ShowAndLogDebugMessage("StartLINSlaveCommunication()", EDebugLevel.VERBOSE);

            ShowAndLogDebugMessage("StartMonitorSlave: -> " + this.GetHashCode().ToString() + " / " + ChannelHandle.ToString(), EDebugLevel.INFORMATION);
            // Flushes the channel, sends "mon_init 0;" and "mon_type 2;", then registers
            // FrameCallBack; each step runs only after the previous one succeeded. ChannelHandle
            // is not checked first.
            retval = BabyLin.BLC_flush(ChannelHandle);

            Test_Func2 = new CallBackJumboFrameDelegate(FrameCallBack);
            if (retval >= 0)
            {
                retval = WriteMonitorAPI(C_MONITOR_INIT, "0");
            }
            if (retval >= 0)
            {
                retval = WriteMonitorAPI(C_MONITOR_TYPE, "2");
            }
            if (retval >= 0)
            {
                retval = BabyLin.BLC_registerJumboFrameCallback(ChannelHandle, Test_Func2);
            }

            if (retval >= 0)
            {
                return new SCommunicationError(ECommunicationError.NO_COM_ERROR);
            }

            return new SCommunicationError(ECommunicationError.COMMAND_FAILED);
        }

        public SCommunicationError StopLINSlaveCommunication()
        {
            // Unregisters the callback, turns monitoring off for 0xff, then resets the monitor;
            // only the mon_off result decides success. liFilterList is kept, so a later
            // WakeUpMaster switches those IDs on again.
            ShowAndLogDebugMessage("StopLINSlaveCommunication()", EDebugLevel.VERBOSE);
            BabyLin.BLC_registerJumboFrameCallback(ChannelHandle, null);

            int retval = WriteMonitorAPI(C_MONITOR_OFF, "0xff");
            WriteMonitorAPI(C_MONITOR_RESET);

            if (retval >= 0)
            {
                return new SCommunicationError(ECommunicationError.NO_COM_ERROR);
            }

            return new SCommunicationError(ECommunicationError.COMMAND_FAILED);
        }

        public GarroVik.Communication.Base.DataTypes.SCommunicationError AddSendPackageToDevice(byte aPID, byte[] aData)
        {
            return AddSendPackageToDeviceIntern(aPID, aData);
        }

        /// <summary>
        /// Slave mode: max. 8 bytes
        /// </summary>
        /// <param name="aPID"></param>
        /// <param name="aData"></param>
        /// <returns></returns>
        private GarroVik.Communication.Base.DataTypes.SCommunicationError AddSendPackageToDeviceIntern(byte aPID, byte[] aData)
        {
            // Sets the response data for aPID through mon_set. Example: aPID 0x21 with data {0x01,
            // 0x02} sends "mon_set 0x21 0x01 0x02 0x00 0x00 0x00 0x00 0x00 0x00;". Data longer
            // than eight bytes get no padding and are sent in full.
            int retval = 0;
            string sBytes = "";
            string sHeader = "0x" + aPID.ToString("X2");

            ShowAndLogDebugMessage("Send LIN to PID: " + sHeader, EDebugLevel.RAW_COM, aData);
            foreach (Byte b in aData)
            {
                sBytes = sBytes + "0x" + b.ToString("X2") + " ";
            }

            // fill missing bytes 
            for (int i = 0; i < (8 - aData.Length); i++)
            {
                sBytes += "0x00 ";
            }

            sBytes = sBytes.Remove(sBytes.Length - 1, 1);

            retval = WriteMonitorAPI(C_MONITOR_SET, sHeader, sBytes);
            // Any non-zero command result counts as failure and is reported as SERIAL_PORT_NULL
            // with the code attached.
            if (retval != 0)
            {
                return new SCommunicationError(ECommunicationError.SERIAL_PORT_NULL, retval);
            }

            return new SCommunicationError(ECommunicationError.NO_COM_ERROR);
        }

        public GarroVik.Communication.Base.DataTypes.SCommunicationError RemoveSendPackageToDevice(byte aPID)
        {
            // Sends "mon_unset 0xNN;" and leaves liFilterList untouched.
            int retval = 0;
            string sHeader = "0x" + aPID.ToString("X2");

            ShowAndLogDebugMessage("Remove LIN to PID: " + sHeader, EDebugLevel.RAW_COM);
            retval = WriteMonitorAPI(C_MONITOR_UNSET, sHeader);
            if (retval != 0)
            {
                return new SCommunicationError(ECommunicationError.SERIAL_PORT_NULL, retval);
            }

            return new SCommunicationError(ECommunicationError.NO_COM_ERROR);
        }

        public GarroVik.Communication.Base.DataTypes.SCommunicationError SetFilter(byte aReceiveAdress)
        {
            // The ID is kept in liFilterList even when the mon_on command fails.
            string sReceiveAdress = "0x" + aReceiveAdress.ToString("X2");   // byte to Hex-String

            // save id in list
            if (!liFilterList.Contains(aReceiveAdress))
            {
                liFilterList.Add(aReceiveAdress);
            }
            if (WriteMonitorAPI(C_MONITOR_ON, sReceiveAdress, "1") >= 0)
            {
                return new SCommunicationError(ECommunicationError.NO_COM_ERROR);
            }
            return new SCommunicationError(ECommunicationError.COMMAND_FAILED);
        }

        public GarroVik.Communication.Base.DataTypes.SCommunicationError ClearFilter(byte aReceiveAdress)
        {
            // The ID is removed from liFilterList before "mon_off 0xNN;" is sent, whatever its
            // result.
            string sReceiveAdress = "0x" + aReceiveAdress.ToString("X2");   // byte to Hex-String

            // remove id from list
            if (liFilterList.Contains(aReceiveAdress))
            {
                liFilterList.Remove(aReceiveAdress);
            }
            if (WriteMonitorAPI(C_MONITOR_OFF, sReceiveAdress) >= 0)
            {
                return new SCommunicationError(ECommunicationError.NO_COM_ERROR);
            }
            return new SCommunicationError(ECommunicationError.COMMAND_FAILED);
        }

        public GarroVik.Communication.Base.DataTypes.SCommunicationError WakeUpMaster()
        {
            // Unregisters the callback, sends mon_init with the two arguments "19000" and "1", the
            // mon_type and mon_xmit commands, then mon_init "0" and mon_type again, and registers
            // Test_Func2. Only that registration is checked. Every ID in liFilterList is then
            // switched on again.
            ShowAndLogDebugMessage("WakeUpMaster()", EDebugLevel.VERBOSE);
            BabyLin.BLC_registerJumboFrameCallback(ChannelHandle, null);

            WriteMonitorAPI(C_MONITOR_INIT, "19000", "1");
            WriteMonitorAPI(C_MONITOR_TYPE, "2");     // fix for LIN1.x devices engaged in API in firmware let PID unknown errors pass which should actually be signaled => so re-engaging this for slaves
            WriteMonitorAPI(C_MONITOR_SEND, "0x08");  // Wake-Up signal
            WriteMonitorAPI(C_MONITOR_INIT, "0");
            WriteMonitorAPI(C_MONITOR_TYPE, "2");     // ignore unknown PID/Checksum/Parity errors for slave responses, because in monitor mode only filtered are ACKed, ignore all others with this command

            if (BabyLin.BLC_registerJumboFrameCallback(ChannelHandle, Test_Func2) < 0)
            {
                return new SCommunicationError(ECommunicationError.COMMAND_FAILED);
            }

            // re-register filtered  slave responses
            foreach (byte b in liFilterList)
            {
                string sReceiveAdress = "0x" + b.ToString("X2");   // byte to Hex-String
                WriteMonitorAPI(C_MONITOR_ON, sReceiveAdress, "1");
            }

            return new SCommunicationError(ECommunicationError.NO_COM_ERROR);
        }
        #endregion SLAVE_Mode

        public int Identify()
        {
            // Always -1 for this port type.
            return -1;
        }
    }
}
