/*
 * Keeps the current port wrapper, the control box list and the bootloader list for one
 * Communication instance, and sends debug messages from instance and static callers to an optional
 * Trace print and an optional trace log database. Every debug call goes through a
 * ShowAndLogDebugMessage overload, which first passes lazily built strings to ShowDebugMessage for
 * the Trace line. If database tracing is enabled and the level passes the threshold, it then
 * inserts a record through TraceLogDB. Setting PortName reuses a cached wrapper for that name or
 * builds a new one from the name prefix, and stores it in a per-name cache when the cache filter
 * allows that port type. The constructor starts with a serial wrapper, one default control box and
 * a bootloader built on that wrapper, so the convenience properties have objects to return before
 * any port is chosen.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Wrapper.UART;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Base;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.LogicLink;
using GarroVik.Communication.Wrapper.PortList;
using GarroVik.Communication.USB;
using System.Threading;
using System.Windows.Forms;
using GarroVik.Communication.SQLite;
using EPortType = GarroVik.Communication.Wrapper.Base.DataTypes.EPortType;

namespace GarroVik.Communication
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public partial class Communication : IDeviceDetection
    {
        internal const string C_GARROVIK_VID = "VID_2E77";
        /// <summary>
        /// Current port wrapper, read by SerialPort, PortName, PortIsOpen and the instance debug
        /// helper. The constructor sets it and nothing here sets it back to null.
        /// </summary>
        private IPortWrapper oSerial;
        // Multibus
        private List<ControlBox> lstControlBox;
        /// <summary>
        /// Bootloaders in order; the Bootloader property returns the first entry, or null when the
        /// list is null or empty.
        /// </summary>
        private List<IBootloader> lstBootloader;
      // Further communication busses...
        private LOGIClinkAPI oLOGIClinkAPI;
        private USBClass oUSBClass;


        /// <summary>
        /// Instance shortcut that passes this instance's current port wrapper, so the database
        /// record gets that port's name and type.
        /// </summary>
        void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel = EDebugLevel.INFORMATION, Exception e = null)
       {
             ShowAndLogDebugMessageStatic(s, iDebugLevel, SerialPort, e);
       }

        /// <summary>
        /// Wraps the plain strings in Lazy values, so the thread id and message are only computed
        /// once a level check lets the message through; the class column is always C_DEBUG_NAME.
        /// </summary>
        static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port = null, Exception e = null)
        {
            ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => GetThreadID()), new Lazy<string>(() => s), iDebugLevel, port, e);
        }

        /// <summary>
        /// File path for the debug trace log.
        /// </summary>
        public static string DBTraceLogFilePath
        {
            get
            {
                return sDBTraceLogFilePath;
            }
            set
            {
                // While database logging is on, a changed path also switches the active log to the
                // new file. Assigning the same path does nothing, so the log is not reopened.
                if (EnableDBTraceLogging)
                {
                    if (sDBTraceLogFilePath != value)
                    {
                        sDBTraceLogFilePath = value;
                        TraceLogDB.SwitchLog(sDBTraceLogFilePath);
                    }
                }
                else
                {
                    // With database logging off, the path is only stored and no log switch takes
                    // place.
                    sDBTraceLogFilePath = value;
                }

            }
        }

        /// <summary>
        /// Set the  debug trace log DB level threshold. 
        /// </summary>
        public static EDebugLevel DBTraceLogLevel
        {
            get 
            {
                try
                {
                    // The level comes from levelSetting once, on the first read, and is cached in
                    // oDBTraceLogLevel.
                    if (!bTraceLevelInit)
                    {
                        var oSetting = levelSetting; 
                        // Enum.IsDefined with a string accepts only an exact, case-sensitive
                        // member name, so a numeric string or a different case falls back to
                        // RAW_COM.
                        if (Enum.IsDefined(typeof(EDebugLevel), oSetting))
                        {
                            oDBTraceLogLevel = (EDebugLevel)Enum.Parse(typeof(EDebugLevel), oSetting);
                        }
                        else
                        {
                            oDBTraceLogLevel = EDebugLevel.RAW_COM; 
                        }
                        bTraceLevelInit = true;
                    }

                    return oDBTraceLogLevel;
                }
                catch (Exception)
                {
                    // Reached for example when levelSetting is null, because Enum.IsDefined throws
                    // on null; bTraceLevelInit stays false, so the next read tries again.
                    return EDebugLevel.RAW_COM; 
                }
            }
            // bTraceLevelInit is raised only in the getter, so a value set before the first read
            // is replaced on that read by levelSetting.
            set { oDBTraceLogLevel = value; }
        }


        /// <summary>
        /// Retrieves the current debug configuration snapshot.
        /// </summary>
        internal static (bool EnableVerboseDebugOutput, EDebugLevel DefaultTraceLogLevel, ECommErrorLogging ErrorLogsMode, 
            bool EnableDBTraceLogging, EDebugLevel DBTraceLogLevel, string DBTraceLogFilePath, bool DBProcessbasedLogging, 
            bool EnableTracePrint) DebugConfiguration
        {
            // A new tuple is built on every read, so callers see the current static values.
            // DefaultTraceLogLevel is fixed at RAW_COM and ErrorLogsMode at ALL, and reading
            // DBTraceLogLevel may trigger its one-time initialisation.
            get
            {
                // Defaults
                var defaultTraceLogLevel = EDebugLevel.RAW_COM;

                return (
                EnableVerboseDebugOutput: EnableVerboseDebugOutput,
                DefaultTraceLogLevel: defaultTraceLogLevel,
                ErrorLogsMode: ECommErrorLogging.ALL,
                EnableDBTraceLogging: EnableDBTraceLogging,
                DBTraceLogLevel: DBTraceLogLevel,
                DBTraceLogFilePath: DBTraceLogFilePath,
                DBProcessbasedLogging: DBProcessbasedLogging,
                EnableTracePrint: EnableTracePrint);
            }
        }


        internal static string GetClassIdentifier(string className, [CallerFilePath]  string filePath = "", [CallerMemberName]  string memberName = "",
                                                 [CallerLineNumber]  int callingLineNum = -1)
        {
            string cFile = GetCallerIdentifier(filePath, memberName, callingLineNum);
            return className + " : " +  cFile;
        }

        internal static string GetCallerIdentifier([CallerFilePath]  string filePath = "" , [CallerMemberName]  string memberName = "",
                                                   [CallerLineNumber]  int callingLineNum = -1 )
        {
            // With an empty path the file part is dropped, giving "[Send():42]". The backslash
            // separates the file name from the member name.
            var file = (string.IsNullOrEmpty(filePath) ? "" : System.IO.Path.GetFileNameWithoutExtension(filePath) + "\\");

            return "[" + file + memberName + "():" + callingLineNum.ToString() + "]";
        }

        /// <summary>
        /// Returns the managed thread id directly followed by the thread name, or by "THR" when the
        /// thread has no name, for example "12THR" or "7Worker"; no separator is inserted.
        /// </summary>
        public static string GetThreadID()
        {
            string sId = "";
            string sIdName = "THR";

            // Note info about Ids : https://learn.microsoft.com/en-us/dotnet/api/system.threading.thread.managedthreadid?view=net-9.0#system-threading-thread-managedthreadid
            try
            {
                sId = Thread.CurrentThread.ManagedThreadId.ToString();
                if (!string.IsNullOrEmpty(Thread.CurrentThread.Name))
                {
                    sIdName = Thread.CurrentThread.Name;
                }
            }
            catch (Exception)
            {
                // Any exception gives an empty string, and ShowDebugMessage treats that as having
                // no thread id.
                return "";
            }

            return sId + sIdName;
        }



        /// <summary>
        /// Cuts a long string to about intLength characters by keeping a start part and an end part
        /// and putting the ellipsis between them; intWeightFactor is the share kept at the start.
        /// </summary>
        public static string ShortenToEllipsisString(string strValue, int intLength, double intWeightFactor = 0.75, string strElipsisCharacters = "..")
        {
            // mu: determines relative size of startSubstr<->endSubstr 
            // ie for 0.5, each has equal size
            // if for 1,  0 length at endSubstr. In detail the ratio of  intLength of startSubstr/endSubstr= mu/(1-mu)
            double mu = intWeightFactor; // ratio of new end string size relative to whoe new length + elipsis
            double rev_mu = 1 - intWeightFactor;  // inveres ratio (how long is the start part compared to the end part)
            // Start length is round(intLength*mu) and end length is round(intLength*(1-mu)).
            // Math.Round rounds halves to even here, so for intLength 10 and 0.75 this gives 8 and
            // 2.
            int length_new_str = (int)Math.Round(intLength * mu, 0);
            int length_new_end = (int)Math.Round(intLength * rev_mu, 0);

            int split_position = strValue.Length - length_new_end;
            // An ellipsis at least two characters longer than the input is replaced by "..".
            if ((strElipsisCharacters.Length >= strValue.Length + 2))
            {
                strElipsisCharacters = "..";
            }
            // The non-short-circuit & evaluates both sides. Shortening happens only when the text
            // is longer than intLength and the end part leaves a positive split position.
            if ((strValue.Length > intLength) & split_position > 0)
            {
                int length_ellipsis = strElipsisCharacters.Length;
                // The ellipsis length is taken from both parts in the same mu ratio, so the result
                // stays close to intLength.
                int length_new_str_stripped = (int)Math.Round(length_ellipsis * mu, 0);
                int length_new_end_stripped = (int)Math.Round(length_ellipsis * rev_mu, 0);
                string strEnd = strValue.Substring(strValue.Length - length_new_end + length_new_end_stripped);
                // Example: 30 characters, intLength 18, mu 0.6 and "..": the parts are 11 and 7,
                // minus 1 and 1 for the ellipsis. The result is the first 10 characters, "..",
                // then the last 6, which is 18 in total.
                string strReturn = strValue.Substring(0, length_new_str - length_new_str_stripped) + strElipsisCharacters + strEnd;
                return strReturn;
            }
            else
            {
                // The input is returned unchanged when it already fits or when the split position
                // is not positive.
                return strValue;
            }
        }

        // Identifying call : sClassName, sMemberName (func/properties), iLineNumber
        internal static void ShowAndLogDebugMessage(Lazy<string> sClass, Lazy<string> sThreadIdentification, ECommunicationError eErrorCode,
                                                    Lazy<string> s, Lazy<string> sStack, EDebugLevel iDebugLevel,
                                                    [CallerFilePath] string filePath = "", [CallerMemberName]  string memberName = "",
                                                    [CallerLineNumber] int callingLineNum = -1)
        {
            // In this overload the Trace line gets an empty port column and no exception text; the
            // caller identifier is only built if the line is formatted.
            ShowDebugMessage(sClass, sThreadIdentification, new Lazy<string>(() => GetCallerIdentifier(filePath, memberName, callingLineNum)), s, new Lazy<string>(() => ""), iDebugLevel, null);

            // Log backup
            if (DebugConfiguration.EnableDBTraceLogging)
            {
                // A message is stored when its level value is at or below DBTraceLogLevel, or
                // whenever verbose output is on. The VERBOSE comparison stays false while
                // DebugConfiguration reports RAW_COM as the default level.
                if (DebugConfiguration.EnableVerboseDebugOutput || (iDebugLevel <= DebugConfiguration.DBTraceLogLevel) || DebugConfiguration.DefaultTraceLogLevel == EDebugLevel.VERBOSE)
                {
                    TraceLogDB oLog = TraceLogDB.GetInstance;
                    string lClassIdentifier = GetClassIdentifier(C_DEBUG_NAME, filePath, memberName, callingLineNum);
                    // The Lazy values are only forced here, after the filter. A null Lazy argument
                    // is logged as empty text.
                    string lThreadIdentifier = (sThreadIdentification == null) ? "" : sThreadIdentification.Value ;
                    string lMessage = (s == null) ?  "" : s.Value;
                    string lStack = (sStack == null) ? "" : sStack.Value;

                    // This overload stores the error code as an int and appends the stack on a new
                    // line after a tab-prefixed ==STACK== marker; no port information is recorded.
                    oLog.InsertLogData(lClassIdentifier, iDebugLevel, lThreadIdentifier, (int)eErrorCode, lMessage + Environment.NewLine + "\t==STACK==" + lStack);
                }
            }


        }
        public static void ShowAndLogDebugMessage(Lazy<string> sClass, Lazy<string> sThreadIdentification, Lazy<string> s,  EDebugLevel iDebugLevel, IPortIdentifier port = null, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "",  [CallerLineNumber] int callingLineNum = -1 )
        {
            // The port identification goes through the null-conditional operator. A null port
            // therefore yields a Lazy with a null value, which ShowDebugMessage turns into an
            // empty column.
            ShowDebugMessage(sClass, sThreadIdentification, new Lazy<string>(() => GetCallerIdentifier(filePath, memberName, callingLineNum)), s, new Lazy<string>(() => port?.Identification), iDebugLevel, e);

            // Log backup
            if (DebugConfiguration.EnableDBTraceLogging)
            {
                // Same filter as the error-code overload, except that verbose output is read
                // directly instead of through DebugConfiguration; both give the same value.
                if (EnableVerboseDebugOutput || (iDebugLevel <= DebugConfiguration.DBTraceLogLevel)|| DebugConfiguration.DefaultTraceLogLevel == EDebugLevel.VERBOSE)
                {
                    TraceLogDB oLog = TraceLogDB.GetInstance;
                    string lClassIdentifier = GetClassIdentifier(C_DEBUG_NAME, filePath, memberName, callingLineNum);
                    string lThreadIdentifier = (sThreadIdentification == null) ? "" : sThreadIdentification.Value;
                    string lMessage = (s == null) ? "" : s.Value;
                    // Without a port the record gets UNKNOWN as its type and an empty port name.
                    var portType = EPortType.UNKNOWN;
                    var lPortName = "";
                    if (port != null)
                    {
                        portType = port.PortType;
                        lPortName = port.Identification;
                    }

                    // The exception only reaches the Trace line; the database record holds the
                    // plain message.
                    oLog.InsertLogData(lClassIdentifier, iDebugLevel,lThreadIdentifier, lMessage, lPortName, portType );
                }
            }
        }

        /// <summary>
        /// Formats one line and writes it through Trace when the level is at or below
        /// DefaultTraceLogLevel, or when verbose output is on, and EnableTracePrint is set.
        /// </summary>
        private static void ShowDebugMessage(Lazy<string> sClass, Lazy<string> sThreadIdentification, Lazy<string > sCaller, Lazy<string> s, Lazy<string> sPortIdentification, EDebugLevel iDebugLevel, Exception e = null)
        {

            if (EnableVerboseDebugOutput || iDebugLevel <= DebugConfiguration.DefaultTraceLogLevel)
            {

                // Testing .Value forces each Lazy here, so every part is evaluated once the level
                // check passes, even when trace printing is off.
                if ((s == null) || (String.IsNullOrEmpty(s.Value)))
                {
                    s = new Lazy<string>(() => "");
                }

                if (e != null)
                {
                    // The original Lazy is captured in a local because s is reassigned next.
                    // Capturing s itself would make the new Lazy read its own Value, and Lazy
                    // rejects that with an exception.
                    var sMessage = s;
                    // Example: exception message "Timeout" with text "read" becomes "CAUGHT
                    // EXCEPTION: Timeout ( read ) ".
                    s = new Lazy<string>(()=> ( "CAUGHT EXCEPTION: " + e.Message + (!String.IsNullOrEmpty(sMessage.Value) ? " ( " + sMessage.Value + " ) ": "")) ); // Overwrite local message if Exception present
                }

                if ((sClass == null) || (String.IsNullOrEmpty(sClass.Value)))
                {
                    sClass = new Lazy<string>(() => "");
                }


                if ((sThreadIdentification == null) || (String.IsNullOrEmpty(sThreadIdentification.Value)))
                {
                    sThreadIdentification = new Lazy<string>(() => "");
                }

                if ((sCaller == null) || (String.IsNullOrEmpty(sCaller.Value)))
                {
                    sCaller = new Lazy<string>(() => "");
                }

                if ((sPortIdentification == null) || (String.IsNullOrEmpty(sPortIdentification.Value)))
                {
                    sPortIdentification = new Lazy<string>(() => "");
                }

                // Local timestamp, then left-aligned padded columns: class 17, port 17, thread 20
                // and message 110 characters, followed by the caller identifier. A 30-character
                // thread id is cut to its first 10 characters, "..", and its last 6.
                Lazy<string> sTraceToPrint = new Lazy<string>( () => $"[{DateTime.Now.ToString("yyMMdd-HHmmss.fff")}]:{"[" + sClass.Value + "]",-17} : {sPortIdentification.Value, -17} : {"[" + ShortenToEllipsisString(sThreadIdentification.Value, 18, 0.6, "..") + "]", -20} : {s.Value,-110} {sCaller.Value}");

                if (DebugConfiguration.EnableTracePrint)
                {
                    Trace.WriteLine(sTraceToPrint.Value);
                }

            }
        }
	

        /// <summary>
        /// Processes the Windows messages waiting on the calling thread so a UI can repaint during
        /// long work; event handlers can run again inside this call.
        /// </summary>
        public static void GUIUpdate()
        {
            Application.DoEvents();
        }


        /// <summary>
        /// Public accessible property for ControlBox to be talked to.
        /// Convenience function - any call, regardless whether single or multiple control box setup is ined
        /// </summary>
        public ControlBox ControlBox
        {
            // With no list, or an empty one, a new ControlBox is returned on every read, so
            // changes made to it are not kept.
            get
            {
                // stub if no control box in list; 
                if ((lstControlBox != null) && (lstControlBox.Count > 0))
                {
                    return lstControlBox[0];
                }
                else
                {
                    return new ControlBox();
                }
            }

            set
            {
                // Replaces the whole list with a single entry, dropping any other control boxes.
                lstControlBox = new List<ControlBox>();
                lstControlBox.Add(value);
            }
        }

        /// <summary>
        /// Public accessible property for all connected ControlBoxes.
        /// When in single control box mode, all controlbox commands are directed towards only one instance.
        /// </summary>
        public List<ControlBox> ControlBoxes
        {
            get
            {
                // PauseMulticastCommunication enumerates this list directly, so it needs a
                // non-null list.
                return lstControlBox;
            }
            set
            {
                lstControlBox = value;

            }
        }

        /// <summary>
        /// Public accsssible property for the bootloader list
        /// </summary>
        public List<IBootloader> BootloaderList
        {
            get
            {
                return lstBootloader;
            }
            set
            {
                lstBootloader = value;

            }
        }

        /// <summary>
        /// Public accessible property for bootloader
        /// Convenience function - any call, regardless whether single or multiple bootloader setup is ined
        /// </summary>
        public IBootloader Bootloader
        {
            // Unlike ControlBox, an empty or null list gives null rather than a new object.
            get
            {
                // stub if no bl in list; 
                if ((lstBootloader != null) && (lstBootloader.Count > 0))
                {
                    return lstBootloader[0];
                }
                else
                {
                    return null;
                }
            }

            set
            {
                // Replaces the whole list with this single bootloader.
                lstBootloader = new List<IBootloader>();
                lstBootloader.Add(value);
            }
        }




        public bool PauseMulticastCommunication
        {
            // True as soon as any control box implementing IMulticastCBDevice reports a pause, and
            // false when none does; boxes without that interface are ignored.
            get
            {
                foreach (var oCB in ControlBoxes)
                {
                    var oMulticastCB = oCB as IMulticastCBDevice;

                    if (oMulticastCB != null)
                    {
                        if (oMulticastCB.PauseMulticastCommunication)
                        {
                            return true;
                        }
                    }
                }

                return false;
            }

            set
            {
                // Pushes the same value to every multicast-capable control box and leaves the
                // others untouched.
                foreach (var oCB in ControlBoxes)
                {
                    var oMulticastCB = oCB as IMulticastCBDevice;

                    if (oMulticastCB != null)
                    {
                        oMulticastCB.PauseMulticastCommunication = value;
                    }

                }
            }
        }





      #region Serial Port

        // Method to test independent port attachment chnage notification 
        public event PortDeviceEventHandler PortDeviceAttached ;
        public event PortDeviceEventHandler PortDeviceRemoved ;

        /// <summary>
        /// Attach and remove filters use the SPortFilter(true) constructor. The cache filter
        /// switches every port type off, so PortName caches nothing until a flag is set.
        /// </summary>
        public SPortFilter PortDeviceAttachedFilter { get; set; } = new SPortFilter(true);
        public SPortFilter PortDeviceRemoveFilter { get; set; } = new SPortFilter(true);
        public SPortFilter PortDeviceCacheFilter { get; set; } = new SPortFilter() { BabyLIN = false, Chantal = false, BluetoothVirtualCOMPorts = false, COMPorts = false, LOGIClink = false, LOGIClinkLIN = false, NetComVirtualCOMPorts = false, USBToSerialConverter = false, USniff = false };
        public Wrapper.Base.PortList PortList { get; set; } = new Wrapper.Base.PortList();
        Dictionary<string, (CommunicationPortWrapper, IPortWrapper)> USBDevicePortCache = new Dictionary<string, (CommunicationPortWrapper, IPortWrapper)>();
        /// <summary>
        /// Maps upper-cased port names to the last wrapper used with them, so PortName can reuse a
        /// wrapper instead of building a new one.
        /// </summary>
        Dictionary<string, IPortWrapper> USBDevicePortCachePort = new Dictionary<string, IPortWrapper>();

        public IPortWrapper SerialPort
        {
            get
            {
                return oSerial;
            }
        }

        public string PortName
        {
            get
            {
                return oSerial.PortName;
            }
            set
            {
                
                // Lookups use the upper-cased name, so "com3" and "COM3" share one entry; a null
                // value throws on ToUpper.
                if (USBDevicePortCachePort?.ContainsKey(value.ToUpper()) ?? false)
                {
                    // The cached wrapper becomes current, then it is closed and reopened only if
                    // it was open, which restarts its connection.
                    oSerial = USBDevicePortCachePort[value.ToUpper()];

                    var isOpen = oSerial.IsOpen;
                    oSerial.Close();
                    if (isOpen) oSerial.Open();
                }
                else
                {
                    // A new wrapper is made only when the name prefix points to another port type.
                    // The old wrapper is closed before it is replaced.
                    if (oSerial.PortType != GetPortType(value))
                    {
                        // Example: going from "COM3" to "USB-LL1" changes the type from SERIALPORT
                        // to LOGICLINK_WRAPPER and builds a new wrapper, while "COM3" to "COM4"
                        // keeps the wrapper and only renames it.
                        SetPortWrapper(GetPortWrapper(GetPortType(value)));
                    }
                }


                // The name is assigned after the wrapper is chosen, so a cached or new wrapper
                // ends up carrying the requested name.
                oSerial.PortName = value;

                var iscachenable = false;

                // SERIALPORT is cached when either COM ports or USB-to-serial converters are
                // enabled; UNKNOWN is never cached.
                switch (oSerial.PortType)
                {
                    case EPortType.SERIALPORT:
                        if (PortDeviceCacheFilter.COMPorts) iscachenable = true;
                        if (PortDeviceCacheFilter.USBToSerialConverter) iscachenable = true;
                        break;

                    case EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER:
                        if (PortDeviceCacheFilter.LOGIClinkLIN) iscachenable = true;
                        break;
                    case EPortType.LOGICLINK_WRAPPER:
                        if (PortDeviceCacheFilter.LOGIClink) iscachenable = true;
                        break;
                    case EPortType.BABYLIN_II_DIRECTMODE_WRAPPER:
                        if (PortDeviceCacheFilter.BabyLIN) iscachenable = true;
                        break;
                    case EPortType.USNIFF:
                        if (PortDeviceCacheFilter.USniff) iscachenable = true;
                        break;
                    case EPortType.CHANTAL:
                        if (PortDeviceCacheFilter.Chantal) iscachenable = true;
                        break;
                    case EPortType.UNKNOWN:
                        break;
                            
                }

                if (iscachenable)
                {
                    // The cache is recreated if it was set to null.
                    if (USBDevicePortCachePort == null) USBDevicePortCachePort = new Dictionary<string, IPortWrapper>();
                    // An existing entry is removed first because Dictionary.Add throws on
                    // duplicate keys, so the cache keeps the latest wrapper for each name.
                    if (USBDevicePortCachePort.ContainsKey(oSerial.PortName.ToUpper())) USBDevicePortCachePort.Remove(oSerial.PortName.ToUpper());
                    USBDevicePortCachePort.Add(oSerial.PortName.ToUpper(), oSerial);
                }

                

            }
        }

        public bool PortIsOpen
        {
            get
            {
                return oSerial.IsOpen;
            }
        }

        /// <summary>
        /// Case-insensitive prefix match. "LIN-LL" must be tested before "LIN", or tunnel names
        /// would map to BabyLIN. For example "lin-ll2" gives LOGICLINK_TUNNELING_LIN_WRAPPER,
        /// "LIN1" gives BABYLIN_II_DIRECTMODE_WRAPPER, and any unmatched prefix gives UNKNOWN.
        /// </summary>
        private EPortType GetPortType(string sPortName)
        {
            if (sPortName.ToUpper().StartsWith("COM".ToUpper()))
            {
                return EPortType.SERIALPORT;
            }
            else if (sPortName.ToUpper().StartsWith("USB-LL".ToUpper()))
                {
                return EPortType.LOGICLINK_WRAPPER;
                }
            else if (sPortName.ToUpper().StartsWith("LIN-LL".ToUpper()))
                {
                return EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER;
                }
            else if (sPortName.ToUpper().StartsWith("LIN".ToUpper()))
                {
                return EPortType.BABYLIN_II_DIRECTMODE_WRAPPER;
                }
            else if (sPortName.ToUpper().StartsWith("DMS-PCIA".ToUpper()))
                {
                return EPortType.CHANTAL;
                }
            else if (sPortName.ToUpper().StartsWith("USNIFF".ToUpper()))
                {
                return EPortType.USNIFF;
                }
            else
                {
                return EPortType.UNKNOWN;
                }
        }

        /// <summary>
        /// Each call returns a new wrapper. Both LOGIClink types yield a DummyPortWrapper when
        /// Disable_LL is set, as do UNKNOWN and any other value.
        /// </summary>
        private IPortWrapper GetPortWrapper(EPortType oPortType)
        {

            switch (oPortType)
            {
                case EPortType.SERIALPORT:
                    return new SerialPortWrapper();
                case EPortType.BABYLIN_II_DIRECTMODE_WRAPPER:
                    return new BabyLINII_DirectMode_PortWrapper();
                case EPortType.LOGICLINK_WRAPPER:
                    if (Communication.Disable_LL)
                    {
                        return new DummyPortWrapper();
                    } else
                    {
                        return new LOGIClink_PortWrapper();
                    }
                case EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER:
                    if (Communication.Disable_LL)
                    {
                        return new DummyPortWrapper();
                    } else
                    {
                        return new LOGIClink_TunnelWrapper();
                    }
                case EPortType.CHANTAL:
                    return new ChantalPortWrapper();
                case EPortType.USNIFF:
                    return new UsniffPortWrapper();
                case EPortType.UNKNOWN:
                    return new DummyPortWrapper();
                default:
                    return new DummyPortWrapper();
            }

        }

            /// <summary>
            /// The current wrapper is closed if open before the switch; the new wrapper is not
            /// opened here.
            /// </summary>
            private void SetPortWrapper(IPortWrapper oPortWrapper)
            {
                if (oSerial.IsOpen)
                {
                    oSerial.Close();
                }

                oSerial = oPortWrapper;
            }

        #endregion




        /// <summary>
        /// Encrypted connect byte sequence to authenticate from "Connect()" 
        /// Dummy declaration with differnet name to avoid invalid overload use from older code versions
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static byte[] ConnectEncr
        {
            set
            {
                // A null assignment is stored as an empty array.
                oConnectEncr = value == null? new byte[0] : value;
            }
        }


         public static EOverruleAllowBlock OverwriteAllowBlockMode { get => enOverwriteAllowBlockMode; set => enOverwriteAllowBlockMode = value; }

        public static bool AllowBlockMode
        {
            get
            {
                // Use_Settings defers to allowBlockModeSetting, Set_True and Set_False force the
                // result, and any other enum value gives false.
                return 
                OverwriteAllowBlockMode switch
                {
                    EOverruleAllowBlock.Use_Settings => allowBlockModeSetting,
                    EOverruleAllowBlock.Set_True => true,
                    EOverruleAllowBlock.Set_False => false,
                    _ => false,
                };
            }

        }
        public static int MaxExpectedNodes { get => iMaxExpectedNodes; set => iMaxExpectedNodes = value; }

        /// <summary>
        /// When true, GetPortWrapper hands out dummy wrappers for LOGIClink names and the
        /// constructor does not fetch the LOGIClink API instance.
        /// </summary>
        public static bool Disable_LL { get { return disableLLSetting; } }

        internal static void UpdateCommInfo(ECommInfoUpdate sInfo)
        {
            // Shorthand that passes empty additional info and an empty device number.
            UpdateCommInfo(sInfo, "", "");

        }
        internal static void UpdateCommInfo(ECommInfoUpdate sInfo, string sAdditionalInfo, string sDeviceNum = "")
        {
            if(  CommInfoUpdateDelegate != null)
            {
                // BeginInvoke runs the handler asynchronously and no EndInvoke is called, so the
                // caller neither waits for the handler nor sees its result.
                CommInfoUpdateDelegate.BeginInvoke(sInfo, sAdditionalInfo, sDeviceNum, null, null);
            }
        }

        public Communication()
        {
            // The serial wrapper is created first because the initial UnknownBootloader is given
            // this wrapper object.
            oSerial = new SerialPortWrapper();
            ControlBoxes = new List<ControlBox>() { new ControlBox() };
            BootloaderList = new List<IBootloader>() { new UnknownBootloader(oSerial) };
            if (!Disable_LL)
            {
                // Skipped when Disable_LL is true, which leaves oLOGIClinkAPI null.
                oLOGIClinkAPI = LOGIClinkAPI.GetInstance; // singleton class
            }
        }


 
    }
}
