/*
 * Wraps a System.IO.Ports.SerialPort in the IPortWrapper shape and logs every setting change,
 * read, write and serial error through Communication.ShowAndLogDebugMessage, with raw data shown
 * as hex. All properties and I/O calls pass straight to one SerialPort instance. Opening caches
 * its BaseStream, and closing closes that stream and then disposes the port, so a wrapper can't be
 * used again after Close. Serial error events collect into ReceivedError flags, and each write
 * clears them. Available port names come from WMI queries and are ordered by the number after the
 * three-letter prefix.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Text;
using System.IO.Ports;   ///Nur für Microsoft .NET.SerialPort notwendig
using System.IO;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.Management;
using System.Diagnostics;
using System.Threading;
using System.ComponentModel.Design;
using GarroVik.Communication.Base.DataTypes.Debug;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Wrapper.Base;

namespace GarroVik.Communication.Wrapper.UART
{
    /// <summary>
    /// Reports itself as a plain serial port or, when IsUSB2LOGICdrive is set, as a USB2LOGICDRIVE
    /// port; all other state lives in the wrapped SerialPort.
    /// </summary>
    public class SerialPortWrapper : PortIdentifier, IPortWrapper
    {
        #region Members

        #region Constants

        ///<summary>
        ///Use this literal to filter debug messages
        ///</summary>
        private static string C_DEBUG_NAME = "SERIALPORT";

        /// <summary>
        /// Prefix for COM-PortName
        /// </summary>
        public const string C_PORTNAME_PREFIX = "COM";

        #endregion

        #region PrivateMembers

        /// <summary>
        /// The port every member works on; Close and CloseBaseStreamPort dispose it.
        /// </summary>
        private SerialPort oSerialNet;
        /// <summary>
        /// BaseStream captured at the end of Open and closed by CloseBaseStreamPort before the port
        /// is disposed.
        /// </summary>
        private Stream oBaseStream;
        /// <summary>
        /// Flags added by ErrorReceived1 and reset to None at the start of each Write or WriteLine.
        /// </summary>
        private EErrorTypes oReceivedErrorType;
        /// <summary>
        /// Guards writes to oReceivedErrorType; ErrorReceived1 holds it and then takes it again in
        /// the setter, which is allowed because Monitor locks are reentrant.
        /// </summary>
        private readonly object oErrorLock = new object();

        #endregion

        #region Delegates

        internal delegate void SerialErrorReceivedEventHandlerDelegate(object sender, SerialErrorReceivedEventArgs e);

        #endregion

        #region Functions

        #region Debug

        /// <summary>
        /// Instance entry for log text; the caller attributes are filled in at the original call
        /// site and forwarded unchanged, so the log names that caller rather than this helper.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null,
                [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, this, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
                [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps a ready string in a Lazy so both static overloads end in the same Lazy-based
            // call.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
                [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Category and thread id are passed as Lazy values as well, so they are built only if
            // the logger reads them.
            Communication.ShowAndLogDebugMessage(
                new Lazy<string>(() => C_DEBUG_NAME),
                new Lazy<string>(() => Communication.GetThreadID()),
                s,
                iDebugLevel,
                port,
                e,
                filePath,
                memberName,
                callingLineNum);
        }

        /// <summary>
        /// Logs a message with a byte payload, for example { 0x01, 0xA2 } becomes "Write() :
        /// 01-A2". A null or empty array is written as "null|empty".
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data,
                [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The hex string is built inside the Lazy, so large buffers are only formatted when
            // the logger asks for the text.
            ShowAndLogDebugMessageStatic(
                new Lazy<string>(() => s + " : " + ((data != null && data.Length != 0) ? BitConverter.ToString(data) : "null|empty")),
                iDebugLevel,
                this,
                null,
                filePath,
                memberName,
                callingLineNum);
        }

        #endregion

        #endregion

        #region Properties

        public override EPortType PortType
        {
            get
            {
                // The port type depends only on the internal IsUSB2LOGICdrive flag, not on
                // anything read from the device.
                if (IsUSB2LOGICdrive)
                {
                    return EPortType.USB2LOGICDRIVE;
                }
                else
                {
                    return EPortType.SERIALPORT;
                }
            }
        }

        /// <summary>
        /// Set to NONE by Close; nothing else in this class reads or writes it.
        /// </summary>
        public EPortMode ActivePortMode { get; set; }

        public int BaudRate
        {
            get { return oSerialNet.BaudRate; }
            set
            {
                // Like most setters here, it logs only when the value changes but always assigns.
                // BaudRate, BreakState, DataBits, DiscardNull, DtrEnable and PortName let port
                // exceptions reach the caller.
                if (oSerialNet.BaudRate != value)
                {
                    ShowAndLogDebugMessage("SetBaudRate: " + value.ToString(), EDebugLevel.INFORMATION);
                }
                oSerialNet.BaudRate = value;
            }
        }

        public bool BreakState
        {
            get { return oSerialNet.BreakState; }
            set
            {
                if (oSerialNet.BreakState != value)
                {
                    ShowAndLogDebugMessage("SetBreakState: " + value.ToString(), EDebugLevel.VERBOSE);
                }
                oSerialNet.BreakState = value;
            }
        }

        public int BytesToRead
        {
            get { return oSerialNet.BytesToRead; }
        }

        public int BytesToWrite
        {
            get { return oSerialNet.BytesToWrite; }
        }

        public int DataBits
        {
            get { return oSerialNet.DataBits; }
            set
            {
                if (oSerialNet.DataBits != value)
                {
                    ShowAndLogDebugMessage("SetDataBits: " + value.ToString(), EDebugLevel.INFORMATION);
                }
                oSerialNet.DataBits = value;
            }
        }

        public bool DiscardNull
        {
            get { return oSerialNet.DiscardNull; }
            set
            {
                if (oSerialNet.DiscardNull != value)
                {
                    ShowAndLogDebugMessage("SetDiscardNull: " + value.ToString(), EDebugLevel.INFORMATION);
                }
                oSerialNet.DiscardNull = value;
            }
        }

        public bool DtrEnable
        {
            get { return oSerialNet.DtrEnable; }
            set
            {
                if (oSerialNet.DtrEnable != value)
                {
                    ShowAndLogDebugMessage("SetDtrEnable: " + value.ToString(), EDebugLevel.INFORMATION);
                }
                oSerialNet.DtrEnable = value;
            }
        }

        public bool IsOpen
        {
            get { return oSerialNet.IsOpen; }
        }

        public string NewLine
        {
            get { return oSerialNet.NewLine; }
            set
            {
                // In this setter and the ones below that use try, an exception thrown by the port
                // is caught and not passed on, so the caller gets no signal that the value was
                // refused.
                try
                {
                    if (oSerialNet.NewLine != value)
                    {
                        ShowAndLogDebugMessage("SetNewLine: " + value.ToString(), EDebugLevel.INFORMATION);
                    }
                    oSerialNet.NewLine = value;
                }
                catch (Exception ex)
                {
                }
            }
        }

        public Parity Parity
        {
            get { return oSerialNet.Parity; }
            set
            {
                try
                {
                    if (oSerialNet.Parity != value)
                    {
                        ShowAndLogDebugMessage("SetParity: " + value.ToString(), EDebugLevel.INFORMATION);
                    }
                    oSerialNet.Parity = value;
                }
                catch (Exception ex)
                {
                }
            }
        }

        public byte ParityReplace
        {
            get { return oSerialNet.ParityReplace; }
            set
            {
                try
                {
                    if (oSerialNet.ParityReplace != value)
                    {
                        ShowAndLogDebugMessage("SetParityReplace: " + value.ToString(), EDebugLevel.INFORMATION);
                    }
                    oSerialNet.ParityReplace = value;
                }
                catch(Exception ex)
                {
                }
            }
        }

        /// <summary>
        /// Overrides the PortIdentifier name with the SerialPort's own PortName, so the identifier
        /// and the port can't disagree.
        /// </summary>
        public override string PortName
        {
            get { return oSerialNet.PortName; }
            set
            {
                if (oSerialNet.PortName != value)
                {
                    ShowAndLogDebugMessage("SetPortName: " + value.ToString(), EDebugLevel.INFORMATION);
                }
                oSerialNet.PortName = value;
            }
        }

        public int ReadBufferSize
        {
            get { return oSerialNet.ReadBufferSize; }
            set
            {
                try
                {
                    if (oSerialNet.ReadBufferSize != value)
                    {
                        ShowAndLogDebugMessage("SetReadBufferSize: " + value.ToString(), EDebugLevel.INFORMATION);
                    }
                    oSerialNet.ReadBufferSize = value;
                }
                catch (Exception ex)
                {
                }
            }
        }

        public int ReadTimeout
        {
            get { return oSerialNet.ReadTimeout; }
            set
            {
                try
                {
                    if (oSerialNet.ReadTimeout != value)
                    {
                        ShowAndLogDebugMessage("SetReadTimeout: " + value.ToString(), EDebugLevel.INFORMATION);
                    }
                    oSerialNet.ReadTimeout = value;
                }
                catch (Exception ex)
                {
                }
            }
        }

        public int ReceivedBytesThreshold
        {
            get { return oSerialNet.ReceivedBytesThreshold; }
            set
            {
                try
                {
                    if (oSerialNet.ReceivedBytesThreshold != value)
                    {
                        ShowAndLogDebugMessage("SetReceivedBytesThreshold: " + value.ToString(), EDebugLevel.INFORMATION);
                    }
                    oSerialNet.ReceivedBytesThreshold = value;
                }
                catch (Exception ex)
                {
                }
            }
        }

        public bool RtsEnable
        {
            get { return oSerialNet.RtsEnable; }
            set
            {
                try
                {
                    if (oSerialNet.RtsEnable != value)
                    {
                        ShowAndLogDebugMessage("SetRtsEnable: " + value.ToString(), EDebugLevel.INFORMATION);
                    }
                    oSerialNet.RtsEnable = value;
                }
                catch (Exception ex)
                {
                }
            }
        }

        public StopBits StopBits
        {
            get { return oSerialNet.StopBits; }
            set
            {
                try
                {
                    if (oSerialNet.StopBits != value)
                    {
                        ShowAndLogDebugMessage("SetStopBits: " + value.ToString(), EDebugLevel.INFORMATION);
                    }
                    oSerialNet.StopBits = value;
                }
                catch (Exception ex)
                {
                }
            }
        }

        public int WriteBufferSize
        {
            get { return oSerialNet.WriteBufferSize; }
            set
            {
                try
                {
                    if (oSerialNet.WriteBufferSize != value)
                    {
                        ShowAndLogDebugMessage("SetWriteBufferSize: " + value.ToString(), EDebugLevel.INFORMATION);
                    }
                    oSerialNet.WriteBufferSize = value;
                }
                catch (Exception ex)
                {
                }
            }
        }

        public int WriteTimeout
        {
            get { return oSerialNet.WriteTimeout; }
            set
            {
                try
                {
                    if (oSerialNet.WriteTimeout != value)
                    {
                        ShowAndLogDebugMessage("SetWriteTimeout: " + value.ToString(), EDebugLevel.INFORMATION);
                    }
                    oSerialNet.WriteTimeout = value;
                }
                catch (Exception ex)
                {
                }
            }
        }

        public Encoding Encoding
        {
            get { return oSerialNet.Encoding; }
            set
            {
                try
                {
                    if (oSerialNet.Encoding != value)
                    {
                        ShowAndLogDebugMessage("SetEncoding: " + value.ToString(), EDebugLevel.INFORMATION);
                    }
                    oSerialNet.Encoding = value;
                }
                catch (Exception ex)
                {
                }
            }
        }

        /// <summary>
        /// Selects the value PortType reports; only code in this assembly can set it.
        /// </summary>
        internal bool IsUSB2LOGICdrive { get; set; }
        #endregion

        #region Constructor

        /// <summary>
        /// Lock taken by Close and CloseBaseStreamPort; Close calls CloseBaseStreamPort while
        /// holding it, which works because the lock is reentrant on the same thread.
        /// </summary>
        object oPadLock = new Object();
        #endregion

        #region Constructor

        /// <summary>
        /// Creates its own SerialPort with the library defaults until the properties are set.
        /// </summary>
        public SerialPortWrapper()
        {
            oSerialNet = new SerialPort();
        }

        /// <summary>
        /// Uses the given SerialPort as is; Close will dispose it, so the caller gives up
        /// ownership.
        /// </summary>
        public SerialPortWrapper(SerialPort oSerialPort)
        {
            oSerialNet = oSerialPort;
        }

        #endregion

        #region Events & Delegates
        
        /// <summary>
        /// Bit flags, each a distinct power of two, so several errors can be held together in
        /// ReceivedError.
        /// </summary>
        [Flags]
        public enum EErrorTypes
        {
            None = 0,
            RXOver = 1,
            Overrun = 2,
            RXParity = 4,
            Frame = 8,
            TXFull = 256
        }
        
        /// <summary>
        /// Reads without the lock; writes go through oErrorLock.
        /// </summary>
        public EErrorTypes ReceivedError
        {
            get {return oReceivedErrorType;}
            private set { lock (oErrorLock) oReceivedErrorType = value; }
        }

        /// <summary>
        /// Serial error handler that ORs the matching flag into ReceivedError, so errors build up
        /// until the next write clears them. For example, a Frame error followed by an Overrun
        /// gives Frame | Overrun (value 10).
        /// </summary>
        public void ErrorReceived1(object sender, SerialErrorReceivedEventArgs e)
        {
            lock (oErrorLock)
            switch (e.EventType)
            {
                case SerialError.Frame:
                    ReceivedError |= EErrorTypes.Frame;
                    ShowAndLogDebugMessage("ErrorReceived: Framing error.", EDebugLevel.ERROR);
                    break;
                case SerialError.Overrun:
                    ReceivedError |= EErrorTypes.Overrun;
                    ShowAndLogDebugMessage("ErrorReceived: Character buffer overrun.", EDebugLevel.ERROR);
                    break;
                case SerialError.RXOver:
                    ReceivedError |= EErrorTypes.RXOver;
                    ShowAndLogDebugMessage("ErrorReceived: Input buffer overflow.", EDebugLevel.ERROR);
                    break;
                case SerialError.RXParity:
                    ReceivedError |= EErrorTypes.RXParity;
                    ShowAndLogDebugMessage("ErrorReceived: Parity error.", EDebugLevel.ERROR);
                    break;
                case SerialError.TXFull:
                    ReceivedError |= EErrorTypes.TXFull;
                    ShowAndLogDebugMessage("ErrorReceived: Output buffer full.", EDebugLevel.ERROR);
                    break;
                // Unknown event types are only logged and add no flag to ReceivedError.
                default:
                    ShowAndLogDebugMessage("COM error received: " + (e.EventType).ToString() + " (" + e.EventType.ToString() + "), " + e.ToString(), EDebugLevel.ERROR);
                    break;
            }
        }

        #endregion

        #region Functions

        #region Public

        /// <summary>
        /// Re-registers the base stream for finalization, the opposite of the GC.SuppressFinalize
        /// in Open, then clears ActivePortMode and closes the stream and port. It does this even if
        /// the first step throws.
        /// </summary>
        public void Close()
        {
            lock (oPadLock)
            {
                ShowAndLogDebugMessage("Close()", EDebugLevel.INFORMATION);
                try
                {
                    // Only an open port with a readable stream is re-registered; a closed port
                    // goes straight to CloseBaseStreamPort.
                    if (oSerialNet.IsOpen)
                    {
                        if (oSerialNet.BaseStream != null)
                        {
                            if (oSerialNet.BaseStream.CanRead)
                            {
                                GC.ReRegisterForFinalize(oSerialNet.BaseStream);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    ShowAndLogDebugMessage("Close()", EDebugLevel.CRITICAL, ex);
                }
                ActivePortMode = EPortMode.NONE;
                // Disposes the SerialPort, so Open on this same wrapper afterwards works on a
                // disposed port.
                CloseBaseStreamPort();
            }
        }

        /// <summary>
        /// Closes the cached stream first and then disposes the port. Each step has its own try, so
        /// a failure in the first still lets the second run.
        /// </summary>
        public void CloseBaseStreamPort()
        {
            lock (oPadLock)
            {
                ShowAndLogDebugMessage("CloseBaseStream()", EDebugLevel.VERBOSE);
                try
                {
                    if (oBaseStream != null)
                    {
                        oBaseStream.Close();
                    }
                }
                catch (Exception ex)
                {
                    ShowAndLogDebugMessage("CloseBaseStream()", EDebugLevel.CRITICAL, ex);
                }
                try
                {
                    // Exceptions from Dispose are caught and not logged.
                    oSerialNet.Dispose();
                }
                catch (Exception ex)
                {
                }
            }
        }

        /// <summary>
        /// Event handler that only writes a log line; nothing in this class subscribes it.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        public void oSerialNetDisposed(object sender, EventArgs e)
        {
            ShowAndLogDebugMessage("Port COM disposed", EDebugLevel.VERBOSE);
        }

        /// <summary>
        /// Does nothing on a closed port; exceptions from the discard are caught and dropped.
        /// TransferData calls this before each write.
        /// </summary>
        public void DiscardInBuffer()
        {
            try
            {
                if (oSerialNet.IsOpen)
                {
                    oSerialNet.DiscardInBuffer();
                    ShowAndLogDebugMessage("DiscardInBuffer()", EDebugLevel.VERBOSE);
                }
            }
            catch (Exception ex)
            {
            }
        }

        public void DiscardOutBuffer()
        {
            try
            {
                if (oSerialNet.IsOpen)
                {
                    oSerialNet.DiscardOutBuffer();
                    ShowAndLogDebugMessage("DiscardOutBuffer()", EDebugLevel.VERBOSE);
                }
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Plain string sort, so "COM10" comes before "COM2"; GetAvailableCOMPorts sorts by number
        /// instead.
        /// </summary>
        public string[] GetPortNames()
        {
            string[] sPortNames = SerialPort.GetPortNames();
            Array.Sort(sPortNames);
            return (sPortNames);
        }

        /// <summary>
        /// Same as GetAvailablePorts: both include USB-to-serial converters.
        /// </summary>
        public string[] GetAvailableCOMPorts()
        {
            return GetAvailableCOMPorts(true);
        }

        public string[] GetAvailablePorts()
        {
            return GetAvailableCOMPorts(true);
        }

        /// <summary>
        /// Joins Win32_SerialPort DeviceIDs with, if asked, USB converter ports, keyed by port
        /// number. For example COM10, COM2 and COM3 come back as COM2, COM3, COM10. A failed WMI
        /// query is logged and leaves the list as it was up to the failure.
        /// </summary>
        public string[] GetAvailableCOMPorts(Boolean bIncludeUSBToSerialConverter)
        {
            // Start time, used only for the duration written to the log below.
            DateTime oStartTime = Convert.ToDateTime(DateTime.Now);

            SortedList<int, string> lPortNames = new SortedList<int, string>();
            string SUSBSerialDeviceCOM = "";
            try
            {
                using ManagementObjectSearcher searcherCOMSerialPorts = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_SerialPort");
                using ManagementObjectCollection oCOMSerialPorts = searcherCOMSerialPorts.Get();
                // A DeviceID that isn't "COM" plus digits, or a second port with the same number,
                // throws inside this loop. The general catch then ends the scan and keeps the
                // ports already added.
                foreach (ManagementObject objCOMSerialPort in oCOMSerialPorts)
                {
                    SUSBSerialDeviceCOM = Convert.ToString(objCOMSerialPort["DeviceID"].ToString());
                    // Removes the first three characters, the length of the "COM" prefix, so
                    // "COM12" gets key 12.
                    lPortNames.Add(Convert.ToInt32(SUSBSerialDeviceCOM.Remove(0, 3)), SUSBSerialDeviceCOM);
                }
            }
            catch (ManagementException ex)
            {
                ShowAndLogDebugMessage("An ManagementException error occurred while querying for WMI data.", EDebugLevel.CRITICAL, ex);
            }
            catch (Exception ex)
            {
                ShowAndLogDebugMessage("General error occurred while querying for WMI data.", EDebugLevel.CRITICAL, ex);
            }

            // USB ports whose number is already in the list are skipped, so each number appears
            // once. This merge is outside the try, so a bad name here reaches the caller.
            if (bIncludeUSBToSerialConverter)
            {
                string[] sUSBSerialPortNames = GetAvailableUSBToSerialCOMPorts();
                foreach (string s in sUSBSerialPortNames)
                {
                    Int32 u16COM = Convert.ToInt32(s.Remove(0, 3));
                    if (!lPortNames.ContainsKey(u16COM))
                    {
                        lPortNames.Add(u16COM, s);
                    }
                }
            }

            // Logs how many milliseconds both WMI queries took together.
            ShowAndLogDebugMessage("GetAvailableCOMPorts(): Time COM WMI [ms]: " + DateTime.Now.Subtract(oStartTime).TotalMilliseconds.ToString(), EDebugLevel.INFORMATION);
            List<string> lSortedPortNames = new List<string>();
            // SortedList values come out in key order, so the array is sorted by port number.
            foreach (string s in lPortNames.Values)
            {
                lSortedPortNames.Add(s);
            }

            return lSortedPortNames.ToArray();
        }

        /// <summary>
        /// Finds Plug and Play entities of one device class whose name contains "USB". Each is
        /// matched to a system port name by a "(COMn)" suffix, for example "USB SERIAL DEVICE
        /// (COM5)" with "COM5" gives key 5.
        /// </summary>
        private string[] GetAvailableUSBToSerialCOMPorts()
        {
            SortedList<int, string> lPortNames = new SortedList<int, string>();
            try
            {
                // Only names the system already reports as serial ports can match, so a converter
                // with no port name is left out.
                String[] sCOMPorts = SerialPort.GetPortNames();
                using ManagementObjectSearcher searcherUSBSerialPorts = new ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'");
                using ManagementObjectCollection oUSBSerialPorts = searcherUSBSerialPorts.Get();
                foreach (ManagementObject objUSBSerialPort in oUSBSerialPorts)
                {
                    // Convert.ToString turns a missing Name into an empty string, which then fails
                    // the "USB" test instead of throwing.
                    String sSerialDeviceName = Convert.ToString(Convert.ToString(objUSBSerialPort["Name"]).ToUpper());
                    if (sSerialDeviceName.Contains("USB"))
                    {
                        // found USB to serial converter
                        foreach (String sCOMPortName in sCOMPorts)
                        {
                            // Both sides are uppercase, so the match ignores case. The break keeps
                            // one port per entity; if two entities end with the same port, Add
                            // throws and the catch ends the scan.
                            if (sSerialDeviceName.EndsWith(String.Format("({0})", sCOMPortName.ToUpper())))
                            {
                                lPortNames.Add(Convert.ToInt32(sCOMPortName.Remove(0, 3)), sCOMPortName);
                                break;
                            }
                        }
                    }
                }
            }
            catch (ManagementException ex)
            {
                ShowAndLogDebugMessage("An ManagementException error occurred while querying for WMI data.", EDebugLevel.CRITICAL, ex);
            }
            catch (Exception ex)
            {
                ShowAndLogDebugMessage("General error occurred while querying for WMI data.", EDebugLevel.CRITICAL, ex);
            }
            List<string> lSortedPortNames = new List<string>();
            foreach (string s in lPortNames.Values)
            {
                lSortedPortNames.Add(s);
            }

            return lSortedPortNames.ToArray();
        }

        /// <summary>
        /// Runs SerialPortFixer on the port name, opens the port, stops the base stream from being
        /// finalized, and caches the stream for CloseBaseStreamPort.
        /// </summary>
        public void Open()
        {
            ShowAndLogDebugMessage("Open()", EDebugLevel.INFORMATION);
            {
                try
                {
                    // Any exception from SerialPortFixer is dropped so the open still goes ahead.
                    SerialPortFixer.Execute(this.PortName);
                }
                catch (Exception ex)
                {
                }
                // Exceptions from opening, such as a port that is busy or missing, reach the
                // caller, and then oBaseStream is not updated.
                oSerialNet.Open();
                ShowAndLogDebugMessage("Port Open()", EDebugLevel.VERBOSE);
                try
                {
                    if (IsOpen)
                    {
                        if (oSerialNet.BaseStream != null)
                        {
                            // Close undoes this with GC.ReRegisterForFinalize, so the two calls
                            // must stay paired.
                            GC.SuppressFinalize(oSerialNet.BaseStream);
                        }
                    }
                }
                catch (Exception ex)
                {
                    ShowAndLogDebugMessage("Open()", EDebugLevel.CRITICAL, ex);
                }
                oBaseStream = oSerialNet.BaseStream;
            }
        }

        /// <summary>
        /// Returns a new array sized offset plus count with the data placed from offset on. For
        /// example offset 4 and count 8 give a 12-byte array, and bytes land at index 4 to 11.
        /// </summary>
        public int Read(out Byte[] buffer, int offset, int count)
        {
              buffer = new Byte[offset + count];

              try
              {
                  // The log in the finally block records the whole buffer, even if fewer bytes
                  // were read or the read threw. A read of no bytes returns at once, as
                  // System.IO.Ports does on .NET (Mono's waits for data and throws a timeout).
                  return count == 0 ? 0 : oSerialNet.Read(buffer, offset, count);
              }
              finally
              {
                  ShowAndLogDebugMessage("Read()", EDebugLevel.RAW_COM, buffer);
              }
        }

        /// <summary>
        /// Char version of the read: it allocates offset plus count chars, and unread slots stay
        /// '\0'.
        /// </summary>
        public int Read(out Char[] buffer, int offset, int count)
        {
            buffer = new Char[offset + count];

            try
            {
                return oSerialNet.Read(buffer, offset, count);
            }
            finally
            {
                // Logs all chars, including unread '\0' slots, encoded with the port's Encoding.
                ShowAndLogDebugMessage("Read()", EDebugLevel.RAW_COM, Encoding.GetBytes(buffer));
            }
        }

        /// <summary>
        /// Address-based reads aren't done by this class: it always gives an empty buffer and -1.
        /// </summary>
        public int Read(Byte[] address, out Byte[] buffer, int offset, int count)
        {
            buffer = new Byte[0];
            return -1;
        }

        /// <summary>
        /// Reads and logs one byte; if the read throws, the exception reaches the caller and
        /// nothing is logged.
        /// </summary>
        public byte ReadByte()
        {
            // SerialPort.ReadByte returns an int that is -1 at end of stream; Convert.ToByte
            // throws OverflowException for that value.
            var returnValue = Convert.ToByte(oSerialNet.ReadByte());
            try
            {
                return returnValue;
            }
            finally
            {
                ShowAndLogDebugMessage("ReadByte()", EDebugLevel.RAW_COM, new Byte[] { returnValue });
            }
        }

        public byte[] ReadExisting()
        {
            // The bytes already received are returned as they are, without any text encoding.
            var returnValue = new byte[oSerialNet.BytesToRead];
            // Shrinks the array to the count actually read. For example 5 bytes reported but 3
            // read leaves a 3-byte array.
            Array.Resize(ref returnValue, oSerialNet.Read(returnValue, 0, returnValue.Length));

            try
            {
                return returnValue;

            }
            finally
            {
                ShowAndLogDebugMessage("ReadExisting()", EDebugLevel.RAW_COM, returnValue);
            }
        }

        public string ReadLine()
        {
            // Waits for the port's NewLine, up to ReadTimeout, and returns text without it; the
            // log line is written after the value is returned.
            var returnValue = Convert.ToString(oSerialNet.ReadLine());
            try
            {
                return returnValue;
            }
            finally
            {
                ShowAndLogDebugMessage("ReadLine(): " + returnValue, EDebugLevel.RAW_COM);
            }
        }

        public string ReadTo(string value)
        {
            // Reads up to the given marker, which is not part of the result, and logs the text.
            var returnValue = Convert.ToString(oSerialNet.ReadTo(value));
            try
            {
                return returnValue;
            }
            finally
            {
                ShowAndLogDebugMessage("ReadTo(): " + returnValue, EDebugLevel.RAW_COM);
            }
        }

        public void Write(Byte[] buffer, int offset, int count)
        {
            try
            {
                // Clears the error flags before sending, so flags seen afterwards come only from
                // events since this write.
                ReceivedError = EErrorTypes.None;
                oSerialNet.Write(buffer, offset, count);
            }
            finally
            {
                // Logs the whole buffer, not only the count bytes from offset. For example
                // Write(buf of 10, 2, 3) sends 3 bytes and logs all 10.
                ShowAndLogDebugMessage("Write()", EDebugLevel.RAW_COM, buffer);
            }
        }

        public void Write(Char[] buffer, int offset, int count)
        {
            try
            {
                ReceivedError = EErrorTypes.None;
                oSerialNet.Write(buffer, offset, count);
            }
            finally
            {
                // Encodes the whole char array with the port's Encoding only for logging, whatever
                // offset and count were given.
                ShowAndLogDebugMessage("Write()", EDebugLevel.RAW_COM, Encoding.GetBytes(buffer));
            }
        }

        public void Write(string text)
        {
            try
            {
                ReceivedError = EErrorTypes.None;
                // SerialPort encodes the text with its Encoding property and sends it.
                oSerialNet.Write(text);
            }
            finally
            {
                ShowAndLogDebugMessage("Write(): " + text, EDebugLevel.RAW_COM);
            }
        }

        /// <summary>
        /// Address-based writes aren't done by this class and always return -1.
        /// </summary>
        public int Write(Byte[] address, Byte[] buffer, int offset, int count)
        {
            return -1;
        }

        /// <summary>
        /// Sends the text followed by NewLine and clears the error flags first, as the other writes
        /// do.
        /// </summary>
        public void WriteLine(string text)
        {
            try
            {
                ReceivedError = EErrorTypes.None;
                oSerialNet.WriteLine(text);
            }
            finally
            {
                ShowAndLogDebugMessage("WriteLine(): " + text, EDebugLevel.RAW_COM);
            }
        }

        /// <summary>
        /// One exchange: clear both buffers, write, wait ReadTimeout, then read. Returns the number
        /// of bytes read, and ReadBuffer comes from Read. For example ReadOffset 2 and ReadCount 10
        /// give a 12-byte buffer with at most 10 bytes from index 2.
        /// </summary>
        public int TransferData(byte[] WriteBuffer, Int32 WriteOffset, Int32 WriteCount, out byte[] ReadBuffer, Int32 ReadOffset, Int32 ReadCount)
        {
            int iBytesRead;

            // Read below always replaces this array through its out parameter.
            ReadBuffer = new Byte[ReadCount - ReadOffset];

            // Discarding first drops stale bytes, so the reply read later belongs to this write.
            // Both calls do nothing on a closed port.
            DiscardInBuffer();
            DiscardOutBuffer();
            Write(WriteBuffer, WriteOffset, WriteCount);
            // Waits one full ReadTimeout in milliseconds before reading, so a 500 ms timeout adds
            // a fixed 500 ms to every exchange. If ReadTimeout is SerialPort.InfiniteTimeout (-1),
            // the wait is skipped and Read waits for data.
            Thread.Sleep(Math.Max(0, ReadTimeout));
            // Reads once, so a reply still arriving after the wait may be returned only in part.
            iBytesRead = Read(out ReadBuffer, ReadOffset, ReadCount);

            return iBytesRead;
        }

        /// <summary>
        /// Always returns -1.
        /// </summary>
        public int Identify()
        {
            return -1;
        }

        #endregion

        #region Destructor

        /// <summary>
        /// Free the instance variable.
        /// </summary>
        /// <remarks>
        /// If we add resources to this class we should implement as IDisposable and implement a call
        /// in the destructor.
        /// </remarks>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        ~SerialPortWrapper()
        {
            // Close also disposes the SerialPort. A wrapper collected while still open therefore
            // releases its port here, after the GC.SuppressFinalize in Open kept the base stream's
            // finalizer from running.
            if (IsOpen)
            Close();
        }

        #endregion

        #endregion

        #endregion
    }
}
