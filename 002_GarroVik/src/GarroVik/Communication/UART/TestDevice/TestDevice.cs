/*
 * Drives a control box over a serial port for test purposes, wrapping each device operation in a
 * connect, act and disconnect cycle that reports an SCommunicationError (a few methods return
 * strings instead). Each user command calls ConnectInternal(true) before touching Comm.ControlBox
 * and DisconnectInternal(true) afterwards. While bManuallyConnectedToDevice is set by Connect(),
 * those two calls do nothing, so a run of commands shares one open session until Disconnect() or
 * ForceDisconnect() clears it. ConnectInternal retries ConnectImpl, which opens the port, checks
 * for an XCP device, applies ConnectMode to the control box and connects. Results are merged so
 * the first device error wins and the disconnect result is reported only when the command itself
 * succeeded.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Text;

using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Base.DataTypes.Fault;
using GarroVik.Communication.UART.Base;
using static GarroVik.Communication.Base.CB.ControlBoxXCP;

namespace GarroVik.Communication.UART.TestDevice
{
    /// <summary>
    /// Holds one Communication instance bound to a single port name; the connection flag and the
    /// mode field are per instance, and nothing here synchronises calls between threads.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    [SuppressMessage("Style", "IDE1006:Benennungsstile", Justification = "<Pending>")]
    public class TestDevice : IDisposable
    {
        /// <summary>
        /// Tag handed to the shared logger so every message from this class carries the same source
        /// name.
        /// </summary>
        private static string C_DEBUG_NAME = "TESTDEVICE";

        /// <summary>
        /// Instance shortcut for plain text messages; it logs with no port identifier, and the
        /// caller attributes capture the original call site, which is then forwarded explicitly
        /// down the overload chain.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null,
[CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The caller information is passed on by hand, because otherwise the attributes on the
            // next overload would record this wrapper as the caller.
            ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
        }
        /// <summary>
        /// Static overload taking a ready string; it wraps the string in a Lazy so all paths end in
        /// the Lazy-based overload below.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, Wrapper.Interfaces.IPortIdentifier port, Exception e = null,
[CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The lambda only returns the already built string, so here the Lazy adds deferral
            // without saving any formatting work.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Final step of the logging chain, which hands the tag, the thread id and the message to
        /// Communication.ShowAndLogDebugMessage, each as a Lazy, so they are produced only if that
        /// method reads them.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, Wrapper.Interfaces.IPortIdentifier port, Exception e = null,
[CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The thread id lookup is also wrapped, so it runs only when the logger asks for the
            // value.
            Communication.ShowAndLogDebugMessage(new(() => C_DEBUG_NAME), new(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Logs a message followed by a byte dump; the hex formatting sits inside the Lazy, so the
        /// byte array is converted only when the text is actually read.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data,
[CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // BitConverter.ToString renders bytes as dash-separated hex, for example { 0x01, 0xA2
            // } gives "01-A2"; a null or zero-length array gives the literal "null|empty".
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + ((data != null) && (data.Length > 0) ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, null, null, filePath, memberName, callingLineNum);
        }

        #region Communication

        /// <summary>
        /// Public link to the serial layer, created in the constructor; the port is opened and
        /// closed through it by ConnectImpl, DisconnectInternal and ForceDisconnect.
        /// </summary>
        public Communication Comm;
        /// <summary>
        /// Port name passed to Comm.Open on every connection attempt, fixed at construction.
        /// </summary>
        private string sComPort;
        /// <summary>
        /// True between a successful Connect() and the next Disconnect() or ForceDisconnect();
        /// while true, automatic connects and disconnects inside the user commands are skipped.
        /// </summary>
        private bool bManuallyConnectedToDevice;
        /// <summary>
        /// Number of retries after the first attempt, so the default of 10 allows 11 calls to
        /// ConnectImpl.
        /// </summary>
        private int iConnectRetries = 10;
        /// <summary>
        /// Connection behaviour chosen by the caller; ConnectImpl translates it into the control
        /// box's own EConnectMode just before connecting.
        /// </summary>
        public enum EConnectModeTT : byte
        {
            Persistent,
            AutoDisconnectOnTimeout
        }
        /// <summary>
        /// Backing field for ConnectMode; its default value is Persistent, the first member.
        /// </summary>
        private EConnectModeTT EConnectMode;
        /// <summary>
        /// Stores the port name and creates the Communication object without opening anything; the
        /// first device access happens on Connect() or on the first user command.
        /// </summary>
        public TestDevice(string sComPortName)
        {
            sComPort = sComPortName;
            Comm = new Communication();
        }

        ~TestDevice()
        {
        }

        private bool disposedValue;

        /// <summary>
        /// Standard dispose pattern; only the managed path (disposing true) disconnects, and the
        /// flag makes repeated calls do nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    // ForceDisconnect ignores the manual connection flag, so disposal closes the
                    // port even after Connect() was called.
                    ForceDisconnect();
                }
            }
            disposedValue = true;
        }

        public void Dispose()
        {
            // Runs the managed cleanup and then removes the object from finalisation.
            Dispose(true);
            GC.SuppressFinalize(this);
        }


        /// <summary>
        /// Read when ConnectImpl runs, so a change takes effect at the next connection, not on a
        /// session that is already open.
        /// </summary>
        public EConnectModeTT ConnectMode
        {
            get { return EConnectMode; }
            set { EConnectMode = value; }
        }

        /// <summary>
        /// Negative values are stored as given, but ConnectInternal then refuses to connect and
        /// returns OUT_OF_RANGE.
        /// </summary>
        public int ConnectRetries
        {
            get { return iConnectRetries; }
            set { iConnectRetries = value; }
        }

        /// <summary>
        /// Opens a session that stays open across user commands until Disconnect() or
        /// ForceDisconnect(); any exception from the connect path, including the unknown mode
        /// exception in ConnectImpl, is turned into MISCELLANEOUS_ERROR carrying the exception.
        /// </summary>
        public SCommunicationError Connect()
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            ShowAndLogDebugMessage("Connect()", EDebugLevel.INFORMATION);

            try
            {
                // The false argument marks the connection as manual, so it is made even if a
                // session already exists and the flag is set afterwards.
                SResult = ConnectInternal(false);
            }
            catch (Exception e)
            {
                SResult = new(ECommunicationError.MISCELLANEOUS_ERROR, e);
            }

            return SResult;
        }

        /// <summary>
        /// Shared connect logic; with bDoAutoConnect true (the user commands' case) it returns at
        /// once when a manual session is open, and with false it always connects and marks the
        /// session as manual.
        /// </summary>
        private SCommunicationError ConnectInternal(bool bDoAutoConnect = true)
        {
            if (bDoAutoConnect && bManuallyConnectedToDevice) return new(ECommunicationError.NO_ERROR);
            // Rejects a negative retry count before any attempt is made.
            if (ConnectRetries < 0) return new(ECommunicationError.OUT_OF_RANGE);
            int i;
            // Counts down from ConnectRetries to 0, giving ConnectRetries + 1 attempts; with
            // ConnectRetries = 2 the attempts run at i = 2, 1, 0, and if all fail the loop leaves
            // i at -1.
            for (i = ConnectRetries; i >= 0; i--)
            {
                // The error detail from a failed attempt is discarded; only success ends the loop
                // early.
                if (!ConnectImpl().IsError) break; 			
			}

            // i below zero means every attempt failed, which is reported as the single code
            // DIRECT_CONNECT_ERROR.
            if (i < 0) return new(ECommunicationError.DIRECT_CONNECT_ERROR);

            // Only the manual path sets the flag, so automatic connections never stop a later
            // automatic disconnect.
            if (!bDoAutoConnect) bManuallyConnectedToDevice = true;

            return new(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// One connection attempt, which opens the port, verifies that an XCP device answers, sets
        /// the control box connect mode and connects the control box; on each failure after opening
        /// it closes the port again, so the next retry starts from a closed port.
        /// </summary>
        private SCommunicationError ConnectImpl()
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            ShowAndLogDebugMessage("ConnectImpl()", EDebugLevel.VERBOSE);

            try
            {
                // Exceptions from opening the port are returned as MISCELLANEOUS_ERROR instead of
                // propagating, so ConnectInternal can simply retry.
                SResult = Comm.Open(sComPort);
                if (SResult.IsError) return SResult;
            }
            catch (Exception e)
            {
                return new(ECommunicationError.MISCELLANEOUS_ERROR, e);
            }

            // Asks the serial layer which XCP-class device is attached; EDevice.None means nothing
            // usable answered, and the port is closed before reporting NO_XCP_DEVICE_CONNECTED.
            if (Comm.GetConnectedDevice(EDeviceClasses.XCPDevices, false, out bool bIsXCPDevice) == EDevice.None)
            {
                Comm.Close();
                return new(ECommunicationError.NO_XCP_DEVICE_CONNECTED);
            }
            else
            {
                // The control box is cast to UnknownXCPOnUARTControlbox to set its mode, so an
                // object of any other control box type would throw InvalidCastException here.
                // Persistent maps to Normal and AutoDisconnectOnTimeout maps to UserDefined.
                if (EConnectMode == EConnectModeTT.Persistent)
                {
                    ((UnknownXCPOnUARTControlbox)Comm.ControlBox).ConnectMode = GarroVik.Communication.Base.CB.ControlBoxXCP.EConnectMode.Normal;
                }
                else if (EConnectMode == EConnectModeTT.AutoDisconnectOnTimeout)
                {
                    ((UnknownXCPOnUARTControlbox)Comm.ControlBox).ConnectMode = GarroVik.Communication.Base.CB.ControlBoxXCP.EConnectMode.UserDefined;
                }
                else
                {
                    // This exception is not caught by ConnectImpl; Connect() converts it to an
                    // error code, while the automatic connect path in the user commands lets it
                    // propagate.
                    throw new Exception("Fatal Error: unknown Connection-Mode supplied!");
                }
                // Connecting the control box is the last step, so the mode set above is already in
                // force during the connect.
                SResult = Comm.ControlBox.Connect();
                if (SResult.IsError)
                {
                    Comm.Close();
                    return SResult;
                }
            }

            return new(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// Ends a manual session; unlike the automatic path it disconnects even when the flag is
        /// set and then clears the flag.
        /// </summary>
        public SCommunicationError Disconnect()
        {
            ShowAndLogDebugMessage("Disconnect()", EDebugLevel.INFORMATION);

            return DisconnectInternal(false);
        }

        /// <summary>
        /// With bDoAutoDisconnect true it leaves a manual session open; otherwise it disconnects
        /// the control box and then closes the port, attempting both steps even if the first
        /// throws.
        /// </summary>
        private SCommunicationError DisconnectInternal(bool bDoAutoDisconnect = true)
        {
            if (bDoAutoDisconnect && bManuallyConnectedToDevice) return new(ECommunicationError.NO_ERROR);

            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            ShowAndLogDebugMessage("DisconnectInternal()", EDebugLevel.INFORMATION);

            try
            {
                // The return value of ControlBox.Disconnect is not examined; only an exception
                // here changes the result.
                Comm.ControlBox.Disconnect();
            }
            catch (Exception e)
            {
                SResult = new(ECommunicationError.MISCELLANEOUS_ERROR, e);
            }

            try
            {
                // The port is closed even when the control box disconnect failed; if both steps
                // throw, this second error replaces the first.
                Comm.Close();
            }
            catch (Exception e)
            {
                SResult = new(ECommunicationError.MISCELLANEOUS_ERROR, e);
            }

            // Clearing the flag only on the manual path keeps an automatic disconnect from ending
            // a session opened with Connect().
            if (!bDoAutoDisconnect) bManuallyConnectedToDevice = false;

            return SResult;
        }

        /// <summary>
        /// Same two-step teardown as DisconnectInternal but with no check of the manual flag, which
        /// it always clears; Dispose relies on this to close the port unconditionally.
        /// </summary>
        public SCommunicationError ForceDisconnect()
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            ShowAndLogDebugMessage("ForceDisconnect()", EDebugLevel.INFORMATION);

            try
            {
                Comm.ControlBox.Disconnect();
            }
            catch (Exception e)
            {
                SResult = new(ECommunicationError.MISCELLANEOUS_ERROR, e);
            }

            try
            {
                Comm.Close();
            }
            catch (Exception e)
            {
                SResult = new(ECommunicationError.MISCELLANEOUS_ERROR, e);
            }

            bManuallyConnectedToDevice = false;

            return SResult;
        }

        #endregion Communication

        #region user commands

        /// <summary>
        /// Reads the fault count from the control box; iLoggedFaults stays -1 if the connection
        /// fails.
        /// </summary>
        public SCommunicationError GetNumberOfLoggedFaults(out int iLoggedFaults)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            iLoggedFaults = -1;
            SResult = ConnectInternal(true);

            if (SResult.IsError) return SResult;

            SResult = Comm.ControlBox.ReadNumberOfLoggedFaults(out iLoggedFaults);
            // Merge rule used by every command below: on a command error the disconnect still runs
            // but its result is dropped, so the caller sees the original error; on success the
            // disconnect result becomes the return value.
            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Reads all logged fault entries; SFaultEntries starts as an empty list, so it is never
        /// null when the connection fails.
        /// </summary>
        public SCommunicationError GetLoggedFaults(out List<StructFaultEntry> SFaultEntries)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            SFaultEntries = new();

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            SResult = Comm.ControlBox.ReadFaultEntries(out SFaultEntries);
            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true); ;

            return SResult;
        }


        /// <summary>
        /// Asks the control box to erase its fault memory, using the usual automatic connect and
        /// disconnect around the call.
        /// </summary>
        public SCommunicationError ClearLoggedFaults()
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            SResult = Comm.ControlBox.ClearFaultMemory();
            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Fault numbers accepted by TriggerFault; only one member is defined.
        /// </summary>
        public enum EFaultNumber
        {
            FLT_HWINIT = 0x5103 //datatype: int
        }

        /// <summary>
        /// Checks the argument before connecting, so an unsupported value returns ARGUMENT_ERROR
        /// without touching the port.
        /// </summary>
        public SCommunicationError TriggerFault(EFaultNumber EFaultNumber)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            
            //for now, we support only this trigger:
            if (EFaultNumber != EFaultNumber.FLT_HWINIT)
            {
                return new(ECommunicationError.ARGUMENT_ERROR);
            }

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            if (EFaultNumber == EFaultNumber.FLT_HWINIT)
            {
                // FLT_HWINIT is triggered with the one-byte user command 10, the same byte that
                // TriggerInternalFault sends.
                SResult = ((IControlBox)Comm.ControlBox).UserCommand(new byte[] { 10 });
            }
            else
            {
                throw new Exception("Error: unknown fault-number to trigger! Check source-code!");
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Sends the single-byte user command 5 and reports the merged command and disconnect
        /// result.
        /// </summary>
        public SCommunicationError TriggerWatchdogReset()
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            byte[] USER_COMMAND_TRIGGER_WATCHDOG_RESET = new byte[1] { 5 };

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            SResult = ((IControlBox)Comm.ControlBox).UserCommand(USER_COMMAND_TRIGGER_WATCHDOG_RESET);

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Sends the single-byte user command 6, following the same connect, command, disconnect
        /// sequence as TriggerWatchdogReset.
        /// </summary>
        public SCommunicationError TriggerLifeCycleCheck()
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            byte[] USER_COMMAND_TRIGGER_LIFE_CYCLE_CHECK = new byte[1] { 6 };

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            SResult = ((IControlBox)Comm.ControlBox).UserCommand(USER_COMMAND_TRIGGER_LIFE_CYCLE_CHECK);

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Sends the single-byte user command 10, the same payload TriggerFault uses for
        /// FLT_HWINIT.
        /// </summary>
        public SCommunicationError TriggerInternalFault()
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            byte[] USER_COMMAND_TRIGGER_INTERNAL_FAULT = new byte[1] { 10 };

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            SResult = ((IControlBox)Comm.ControlBox).UserCommand(USER_COMMAND_TRIGGER_INTERNAL_FAULT);

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }


        /// <summary>
        /// Reads one byte from RAM offset 63; the value is copied only after the disconnect has
        /// succeeded, so a failed disconnect leaves iLastResetCause at 0 even when the read worked.
        /// </summary>
        public SCommunicationError GetLastResetCause(out int iLastResetCause)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            // The 2048-byte buffer is replaced by the array that Read returns through its out
            // parameter.
            byte[] arrData = new byte[2048];
            iLastResetCause = 0;

            SResult = ConnectInternal(true);

            if (SResult.IsError) return SResult;

            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrData, 63, 1);
            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            if (SResult.IsError) return SResult;

            // The byte is widened to int, so the result lies in 0..255.
            iLastResetCause = arrData[0];

            return SResult;
        }

        /// <summary>
        /// Interpretation of the second byte at RAM offset 112 in GetRelayClicks; 0 gives Normal
        /// and 1 gives Slow.
        /// </summary>
        public enum ERelayClickSpeed
        {
            Normal,
            Slow
        }

        /// <summary>
        /// Reads two bytes at RAM offset 112, the first being the click count and the second the
        /// speed; both outputs keep their defaults (0 and Normal) if the read fails.
        /// </summary>
        public SCommunicationError GetRelayClicks(out int iNumberofRelayClicks, out ERelayClickSpeed oRelayClickSpeed)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            iNumberofRelayClicks = 0;
            oRelayClickSpeed = ERelayClickSpeed.Normal;

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            byte[] arrData = new byte[2];

            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrData, 112, 2);

            if (SResult.IsError == false)
            {
                iNumberofRelayClicks = arrData[0];
                // The cast does not validate the byte, so a value other than 0 or 1 yields an enum
                // value with no named member.
                oRelayClickSpeed = (ERelayClickSpeed)arrData[1];
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Writes two zero bytes to RAM offset 112, the location GetRelayClicks and
        /// GetLastRelayClickInfo read, which resets both values to 0.
        /// </summary>
        public SCommunicationError ClearRelayClicks()
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            byte[] arrData = new byte[2];

            SResult = Comm.ControlBox.Write(EDataLocation.RAM_DATA, arrData, 112, 2);

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Calls the control box's ClearCurrents inside the usual automatic connect and disconnect.
        /// </summary>
        public SCommunicationError ClearLoggedCurrents()
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            SResult = Comm.ControlBox.ClearCurrents();

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Calls the control box's ClearDriveStatistics inside the usual automatic connect and
        /// disconnect.
        /// </summary>
        public SCommunicationError ClearLoggedDriveStatistics()
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            SResult = Comm.ControlBox.ClearDriveStatistics();

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// SVersionInfo is pre-filled through its bool constructor, so the caller gets that value
        /// if the connection fails; otherwise it is replaced by GetVersion's output.
        /// </summary>
        public SCommunicationError GetVersionInfo(out StructVersionInfo SVersionInfo)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            SVersionInfo = new(true);

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            SResult = Comm.ControlBox.GetVersion(out SVersionInfo);

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Reads the product information record through the UnknownXCPOnUARTControlbox cast;
        /// several methods below use the same call to learn the channel count.
        /// </summary>
        public SCommunicationError GetInternalProductInfo(out StructInternalProductInfo SInternalProductInfo)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            SInternalProductInfo = new();

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            SResult = ((UnknownXCPOnUARTControlbox)Comm.ControlBox).GetInternalProductInfo(out SInternalProductInfo);

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Expects exactly 16 hex digits in either case and writes them as 8 bytes; the input is
        /// validated before connecting, so malformed text never opens the port.
        /// </summary>
        public SCommunicationError WriteInternalProductInfo(String aProductInfo)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            byte[] arrData = new byte[30];

            //check if all characters are hex characters:
            if(String.IsNullOrEmpty(aProductInfo) || (aProductInfo.Length != 16))
            {
                return new(ECommunicationError.ARGUMENT_ERROR);
            }
            // Each character is upper-cased and looked up in the digit string, so "0a1B..." passes
            // while a space or 'G' gives ARGUMENT_ERROR.
            for (int i =0; i <=aProductInfo.Length-1; i++)
            {
                if (!("0123456789ABCDEF".ToUpper()).Contains(aProductInfo[i].ToString().ToUpper()))
                {
                    return new(ECommunicationError.ARGUMENT_ERROR);
                }
            }

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            //prepare data:
            byte[] data = new byte[8];
            for (int i=0; i<8; i++)
            {
                // Two characters form one byte, in order; for example "0A1B000000000000" becomes
                // 0x0A, 0x1B and six 0x00 bytes.
                data[i] = Byte.Parse(aProductInfo.Substring(i*2, 2),System.Globalization.NumberStyles.HexNumber, System.Globalization.CultureInfo.InvariantCulture);
            }
            // Sent through the IControlBox interface view of the control box, not through the
            // concrete type.
            SResult = ((IControlBox)Comm.ControlBox).WriteInternalProductInfo(data);

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Stores a name of up to 30 characters in the 30-byte block at RAM offset 24, padded with
        /// zero bytes; a longer name gives OUT_OF_RANGE before any connection, and a null name
        /// throws on the length check.
        /// </summary>
        public SCommunicationError WriteProductName(String aProductName)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            byte[] arrData = new byte[30];

            if (aProductName.Length > 30)
            {
                return new(ECommunicationError.OUT_OF_RANGE);
            }

            SResult = ConnectInternal(true);

            if (SResult.IsError) return SResult;

            //it is important to set all bytes to 0x00 first:
            Array.Clear(arrData, 0, arrData.Length);

            //get the bytes from the product-name-string to arrData:
            Array.Copy(Encoding.ASCII.GetBytes(aProductName), 0, arrData, 0, aProductName.Length);

            // The full 30 bytes are always written, so the zero padding overwrites any tail left
            // by a longer previous name.
            SResult = Comm.ControlBox.Write(EDataLocation.RAM_DATA, arrData, 24, 30);

            // A write the device reports as successful but with a byte count other than 30 is
            // turned into ERROR_RESPONCE_FROM_HW.
            if (!SResult.IsError && (SResult.AffectedDataBytesOrElements != 30))
            {
                SResult = new(ECommunicationError.ERROR_RESPONCE_FROM_HW);
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Reads the 30-byte name block at RAM offset 24 and returns it as ASCII text.
        /// </summary>
        public SCommunicationError ReadProductName(out String aProductName)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            byte[] arrData = new byte[30];

            aProductName = "";

            SResult = ConnectInternal(true);

            if (SResult.IsError) return SResult;

            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrData, 24, 30);

            if (!SResult.IsError && SResult.AffectedDataBytesOrElements != 30)
            {
                SResult = new(ECommunicationError.ERROR_RESPONCE_FROM_HW);
            }

            // Decoding runs even after an error result; zero bytes are trimmed from both ends, so
            // a block of "ABC" plus 27 zeros gives "ABC".
            aProductName = Encoding.ASCII.GetString(arrData, 0, 30).Trim((char)0x00);

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Returns one signed 16-bit position per hardware channel, with the array length taken
        /// from the product information record.
        /// </summary>
        public SCommunicationError GetActuatorPositions(out int[] aPositions)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            aPositions = new int[0];

            SResult = ConnectInternal(true);
            // On connection failure aPositions is the empty array set above, never null.
            if (SResult.IsError) return SResult; 

            StructInternalProductInfo SInternalProductInfo = new();

            SResult = ((UnknownXCPOnUARTControlbox)Comm.ControlBox).GetInternalProductInfo(out SInternalProductInfo);
            if(!SResult.IsError)
            {
                //size of the returned array has to be of the size of the channels in the control-box:
                aPositions = new int[SInternalProductInfo.NumMultiFunctionalHardwareChannels];

                byte[] arrData = new byte[10];
                // All 10 bytes at RAM offset 69 are read in one request, and each channel then
                // takes two of them.
                SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrData, 69, 10);

                if(!SResult.IsError) 
                {  
                    for (int i = 0; i < aPositions.Length; i++)
                    {
                        // Channel i uses bytes 2i and 2i+1 in the machine byte order BitConverter
                        // uses; on a little-endian machine, bytes 0x10, 0x00 give 16 and 0xFF,
                        // 0xFF give -1.
                        aPositions[i] = BitConverter.ToInt16 (arrData, (i*2));
                    }

                    SResult = new(ECommunicationError.NO_ERROR);
                }
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Reads 0xC0 (192) bytes from the LOCAL_SETTINGS area starting at offset 0; despite the
        /// parameter name the result is raw bytes.
        /// </summary>
        public SCommunicationError GetLocalSettings(out byte[] aPositions)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            aPositions = new byte[0];

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;
            SResult = Comm.ControlBox.Read(EDataLocation.LOCAL_SETTINGS, out aPositions, 0, 0xc0);

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }


        /// <summary>
        /// Returns the channel count from the product information record; iChannels stays -1 if
        /// connecting or reading fails.
        /// </summary>
        public SCommunicationError GetNumMultiFunctionalHardwareChannels(out int iChannels)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            iChannels = -1;

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            StructInternalProductInfo SInternalProductInfo = new();

            SResult = ((UnknownXCPOnUARTControlbox)Comm.ControlBox).GetInternalProductInfo(out SInternalProductInfo);

            if (!SResult.IsError)
            {
                iChannels = SInternalProductInfo.NumMultiFunctionalHardwareChannels;
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Fills one array of 2 × pNum_of_channels values, where the first half holds positions
        /// from RAM offset 69 and the second half holds rounded speeds read from RAM offset 70; the
        /// caller supplies the channel count instead of it being read from the device.
        /// </summary>
        public SCommunicationError GetActuatorSpeedAndPositions(out int[] aPositions, int pNum_of_channels)
        {

            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            aPositions = new int[0];

            SResult = ConnectInternal(true);
            
            if (SResult.IsError) return SResult;

            // With pNum_of_channels = 2 the array has 4 slots: [0] and [1] are positions, [2] and
            // [3] are the speeds of channels 0 and 1.
            aPositions = new int[pNum_of_channels * 2];
            byte[] arrData = new byte[10];
            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrData, 69, 10);

            if (!SResult.IsError)
            {
                for (int i = 0; i < pNum_of_channels; i++)
                {
                    aPositions[i] = BitConverter.ToInt16(arrData, (i * 2));
                }

                SResult = new(ECommunicationError.NO_ERROR);

            }

            //------------------ get speed ------------------
            if (!SResult.IsError)
            {
                // Speeds are always decoded for 5 channels, and only the first pNum_of_channels of
                // them are copied out.
                double[] aSpeeds = new double[5];
                byte[] ba_Message = new byte[2048];
                int iIndex = 0;

                // Unlike the position read, this result is not checked before decoding, and its
                // error code becomes the one that is merged at the end.
                SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out ba_Message, 70, 10);

                for (int i = 0; i < 5; i++)
                {
                    iIndex = 2 * i;

                    //no actuator connected
                    if ((ba_Message[iIndex] == 0xff) && (ba_Message[iIndex + 1] == 0xff))
                    {
                        aSpeeds[i] = 0;
                    }
                    else //calculate real speed
                    {
                        // Assembles a 16-bit value with the second byte as the high byte, for
                        // example bytes 0x40, 0x00 give 0x0040 = 64.
                        int iExtended = (ba_Message[iIndex + 1] << 8) + ba_Message[iIndex];
                        // Two's complement sign conversion: 0xFFC0 has bit 15 set, so it becomes
                        // -((0xFFC0 ^ 0xFFFF) + 1) = -(0x3F + 1) = -64.
                        int iSignedSpeed = ((iExtended & 0x8000) == 0x8000) ? -((iExtended ^ 0xFFFF) + 1) : iExtended;
                        // Scaling by 2^-6 means dividing by 64, so raw 64 gives 1.0 and raw -64
                        // gives -1.0.
                        aSpeeds[i] = iSignedSpeed * Math.Pow(2, -6);
                    }
                }

                int j = 0;
                for (int i = pNum_of_channels; i < (pNum_of_channels * 2); i++)
                {
                    // Math.Round uses banker's rounding by default, so 2.5 becomes 2 and 3.5
                    // becomes 4.
                    aPositions[i] = (int)Math.Round(aSpeeds[j]);
                    j++;
                }
            };

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true); 

            return SResult;
        }

        /// <summary>
        /// Reads pBytesToRead bytes from the NVDATA area at pAddress; the pre-sized array is
        /// replaced by whatever Read returns.
        /// </summary>
        public SCommunicationError ReadAddress(out byte[] pArray, long pAddress, int pBytesToRead)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            pArray = new byte[pBytesToRead];

            
            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;
            SResult = Comm.ControlBox.Read(EDataLocation.NVDATA, out pArray, pAddress, pBytesToRead);

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Returns one group number per channel, read as single bytes from RAM offset 109 and sized
        /// by the product information channel count.
        /// </summary>
        public SCommunicationError GetMotorGroupAssigment(out int[] aInfo)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            aInfo = new int[0];

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            StructInternalProductInfo SInternalProductInfo = new();

            SResult = ((UnknownXCPOnUARTControlbox)Comm.ControlBox).GetInternalProductInfo(out SInternalProductInfo);
            if (!SResult.IsError)
            {
                //size of the returned array has to be of the size of the channels in the control-box:
                aInfo = new int[SInternalProductInfo.NumMultiFunctionalHardwareChannels];

                byte[] aData = new byte[10];
                SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out aData, 109, 10);

                if (!SResult.IsError)
                {
                    for (int i = 0; i < aInfo.Length; i++)
                    {
                        //Note: values returned by the control-box are from 0..3, but values
                        //      in the UI are from 1..4. Therefore we "upscale" the numbers
                        //      by adding one here:
                        aInfo[i] = aData[i] + 1;
                    }
                    
                    SResult = new(ECommunicationError.NO_ERROR);
                }
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Returns the 18 bytes at RAM offset 26 as 36 uppercase hex characters with no separators,
        /// the two loops simply continuing the same string; a failed connection returns an empty
        /// string, and a read error or a wrong length returns text starting with "Err:".
        /// </summary>
        public String GetUICharacteristicsString()
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            SResult = ConnectInternal(true);
            if (SResult.IsError) return String.Empty;

            byte[] arrData = new byte[2048];
            string sReturn = String.Empty;

            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrData, 26, 18);

            if (SResult.IsError == false)
            {
                if (SResult.AffectedDataBytesOrElements == 18)
                {
                    for (int i = 0; i < 16; i++)
                    {
                        sReturn = sReturn + string.Format("{0:X2}", arrData[i]);
                    }

                    for (int i = 16; i <= 17; i++)
                    {
                        sReturn = sReturn + string.Format("{0:X2}", arrData[i]);
                    }
                }
                else
                {
                    sReturn = "Err: Length = " + SResult.ToString();
                }
            }
            else
            {
                sReturn = "Err: " + SResult.ToString();
            }

            // The disconnect result is only used to update SResult; the returned text is not
            // changed by a failed disconnect.
            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return sReturn;
        }

        /// <summary>
        /// Formats the 58 bytes at RAM offset 114 as text for display: the first 56 bytes are shown
        /// as hex, 16 bytes per tab-indented line, and the last two follow on a separate
        /// "Checksum=" line.
        /// </summary>
        public String GetHWSettingsString()
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            SResult = ConnectInternal(true);
            if (SResult.IsError) return String.Empty;

            byte[] arrData = new byte[2048];
            string sReturn = String.Empty;

            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrData, 114, 58);

            if (SResult.IsError == false)
            {
                if (SResult.AffectedDataBytesOrElements == 58)
                {
                    sReturn = sReturn + "\t\t";
                    for (int i = 0; i < 56; i++)
                    {
                        sReturn = sReturn + string.Format("{0:X2}", arrData[i]);
                        // A line break and indent follow bytes 15, 31 and 47, giving three full
                        // lines of 32 hex characters and a fourth line of 8 bytes before the
                        // checksum line.
                        if ((i + 1) % 16 == 0) sReturn = sReturn + Environment.NewLine + "\t\t";
                    }

                    sReturn = sReturn + Environment.NewLine + "\t\tChecksum=";
                    for (int i = 56; i < 58; i++)
                    {
                        sReturn = sReturn + string.Format("{0:X2}", arrData[i]);
                    }
                }
                else
                {
                    sReturn = "Err: Length " + SResult.ToString();
                }
            }
            else
            {
                sReturn = "Err: " + SResult.ToString();
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return sReturn;
        }

        /// <summary>
        /// Reads one byte at RAM offset 50; iNumOfPowerFailErrors stays -1 on any failure, and a
        /// reply that is not exactly 1 byte gives ERROR_RESPONCE_FROM_HW.
        /// </summary>
        public SCommunicationError GetNumberOfPowerFailErrors(out int iNumOfPowerFailErrors)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            iNumOfPowerFailErrors = -1;

            SResult = ConnectInternal(true);

            if (SResult.IsError) return SResult;

            byte[] arrData = new byte[2048];

            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrData, 50, 1);

            if (SResult.IsError == false)
            {
                if (SResult.AffectedDataBytesOrElements == 1)
                {
                    iNumOfPowerFailErrors = arrData[0];
                }
                else
                {
                    SResult = new(ECommunicationError.ERROR_RESPONCE_FROM_HW);
                }
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Same single-byte read pattern at RAM offset 49, with iNumberOfPowerOffs staying -1 on
        /// failure.
        /// </summary>
        public SCommunicationError GetNumberOfPowerOffs(out int iNumberOfPowerOffs)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            iNumberOfPowerOffs = -1;

            SResult = ConnectInternal(true);

            if (SResult.IsError) return SResult;

            byte[] arrData = new byte[2048];

            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrData, 49, 1);

            if (SResult.IsError == false)
            {
                if (SResult.AffectedDataBytesOrElements == 1)
                {
                    iNumberOfPowerOffs = arrData[0];
                }
                else
                {
                    SResult = new(ECommunicationError.ERROR_RESPONCE_FROM_HW);
                }
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Same single-byte read pattern at RAM offset 48, returning the raw byte value 0..255 as
        /// the state.
        /// </summary>
        public SCommunicationError GetSystemState(out int iSystemState)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            iSystemState = -1;

            SResult = ConnectInternal(true);

            if (SResult.IsError) return SResult;

            byte[] arrData = new byte[2048];

            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrData, 48, 1);

            if (SResult.IsError == false)
            {
                if (SResult.AffectedDataBytesOrElements == 1)
                {
                    iSystemState = arrData[0];
                }
                else
                {
                    SResult = new(ECommunicationError.ERROR_RESPONCE_FROM_HW);
                }
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Reads the two bytes at RAM offset 112 that GetRelayClicks also reads, requires both to
        /// arrive, and returns only the first.
        /// </summary>
        public SCommunicationError GetLastRelayClickInfo(out int iLastRelayClickInfo)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            iLastRelayClickInfo = -1;

            SResult = ConnectInternal(true);

            if (SResult.IsError) return SResult;

            byte[] arrData = new byte[2048];

            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrData, 112, 2);

            if (SResult.IsError == false)
            {
                if (SResult.AffectedDataBytesOrElements == 2)
                {
                    iLastRelayClickInfo = arrData[0];
                }
                else
                {
                    SResult = new(ECommunicationError.ERROR_RESPONCE_FROM_HW);
                }
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Decodes 5 speed values from the 10 bytes at RAM offset 70 using the same rule as
        /// GetActuatorSpeedAndPositions, with no rounding; the parameter name aside, the output
        /// holds speeds.
        /// </summary>
        public SCommunicationError GetActuatorSpeed(out double[] aPositions)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);
            aPositions = new double[0];

            SResult = ConnectInternal(true);
            
            if (SResult.IsError) return SResult;

            double[] aSpeeds = new double[5];
            byte[] ba_Message = new byte[2048];             
            int iIndex = 0;

            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out ba_Message, 70, 10);

            for (int i = 0; i < 5; i++)
            {
                iIndex = 2 * i;

                // A pair of 0xFF bytes yields speed 0 instead of the value -1/64 the signed
                // decoding would otherwise give.
                if ((ba_Message[iIndex] == 0xff) && (ba_Message[iIndex + 1] == 0xff))
			    {
				    aSpeeds[i] = 0;
                }
			    else
			    {
				    int iExtended = (ba_Message[iIndex + 1] << 8) + ba_Message[iIndex];
				    int iSignedSpeed = ((iExtended & 0x8000) == 0x8000) ? -((iExtended ^ 0xFFFF) + 1) : iExtended;
				    aSpeeds[i] = iSignedSpeed * Math.Pow(2, -6);
			    }
            }

            // The output always has 5 entries once the connection succeeds, whatever the channel
            // count.
            aPositions = aSpeeds;

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }


        /// <summary>
        /// Commands one channel to a position using the 5-byte user command 0xA0, after checking
        /// the channel index against the channel count from the product information record.
        /// </summary>
        public SCommunicationError SetActuatorPosition(int iMotChanNumber, int iPosition)
        {
            SCommunicationError SResult = new(ECommunicationError.NO_ERROR);

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            StructInternalProductInfo SInternalProductInfo = new();

            SResult = ((UnknownXCPOnUARTControlbox)Comm.ControlBox).GetInternalProductInfo(out SInternalProductInfo);

            if (!SResult.IsError)
            {
                // Indices run from 0 up to the channel count minus 1; an index equal to the count
                // or above gives INVALID_CHANNEL_NUMBER with no command sent.
                if (iMotChanNumber >= SInternalProductInfo.NumMultiFunctionalHardwareChannels)
                {
                    SResult = new(ECommunicationError.INVALID_CHANNEL_NUMBER);
                }
                else
                {
                    byte[] aData = new byte[10];

                    // The position block is read first and a read failure stops the command, but
                    // the bytes themselves are not used to build the command.
                    SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out aData, 69, 10);

                    if (!SResult.IsError)
                    {
                        byte[] cmd = new byte[5];
                        cmd[0] = 0xa0;
                        // Bytes 1 and 2 carry a channel bit mask, for example channel 2 gives 1 <<
                        // 2 = 4, written as 04 00 in little-endian byte order.
                        Array.Copy(BitConverter.GetBytes(Convert.ToUInt16(1 << iMotChanNumber)), 0, cmd, 1, 2);
                        // Bytes 3 and 4 carry the target position as a signed 16-bit value;
                        // Convert.ToInt16 throws OverflowException for values outside
                        // -32768..32767.
                        Array.Copy(BitConverter.GetBytes(Convert.ToInt16(iPosition)), 0, cmd, 3, 2);

                        SResult = ((IControlBox)Comm.ControlBox).UserCommand(cmd);
                    }
                }
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Copies the device's parameter image into a file: it reads the image length from RAM
        /// offset 16 bit-wise stored at offset 17, then reads that many bytes and writes them to
        /// aImagePath, replacing any existing file.
        /// </summary>
        public SCommunicationError UploadParameterImage(string aImagePath)
        {
            SCommunicationError SResult = new SCommunicationError(ECommunicationError.NO_ERROR);
            int i;
            byte[] arrData = new byte[3];

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrData, 17, 2);

            if (!SResult.IsError)
            {
                if (SResult.AffectedDataBytesOrElements == 2)
                {
                    // The length is little-endian across the two bytes, for example 0x00, 0x02
                    // gives 0x0200 = 512 bytes.
                    i = ((arrData[1] << 8) + (arrData[0]));

                    arrData = new byte[i];

                    // This Read overload takes no data location argument, and the reply must
                    // contain exactly i bytes before the file is written.
                    SResult = Comm.ControlBox.Read(out arrData, 0, i);

                    if (!SResult.IsError)
                    {
                        if (SResult.AffectedDataBytesOrElements == i)
                        {
                            // FileMode.Create truncates an existing file, so a short or failed
                            // earlier image is fully replaced.
                            FileStream ssourcefile = new FileStream(aImagePath, FileMode.Create);

                            ssourcefile.Write(arrData, 0, arrData.Length);

                            ssourcefile.Close();
                        }
                        else
                        {
                            SResult = new(ECommunicationError.ERROR_RESPONCE_FROM_HW);
                        }
                    }
                }
                else
                {
                    SResult = new(ECommunicationError.ERROR_RESPONCE_FROM_HW);
                }
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }

        /// <summary>
        /// Writes a parameter image from a file to the device and verifies it: it reads the
        /// expected length, starts the download, writes the file, reads the data back, compares
        /// every byte and only then calls ParameterCommit(false); any mismatch stops the sequence
        /// before the commit.
        /// </summary>
        public SCommunicationError DownloadParameterImage(string aImagePath)
        {
            SCommunicationError SResult = new SCommunicationError(ECommunicationError.NO_ERROR);
            int iNumberOfBytesRead;
            byte[] arrDataToDownloadInHDDPar = new byte[2048];            
            byte[] arrDataTemp = new byte[2048];            

            SResult = ConnectInternal(true);
            if (SResult.IsError) return SResult;

            SResult = Comm.ControlBox.Read(EDataLocation.RAM_DATA, out arrDataTemp, 17, 2);
            if (!SResult.IsError)
            {
                //get length of HDDPar:
                if (SResult.AffectedDataBytesOrElements == 2)
                {
                    // Same little-endian length as in UploadParameterImage; the file must match it
                    // exactly.
                    int iLengthOfHDDPar = ((arrDataTemp[1] << 8) + (arrDataTemp[0]));
                    arrDataToDownloadInHDDPar = new byte[iLengthOfHDDPar];

                    arrDataToDownloadInHDDPar = new byte[iLengthOfHDDPar];

                    // The download is started before the file is opened, and a missing file makes
                    // the FileStream constructor throw FileNotFoundException, which is not caught
                    // here.
                    SResult = Comm.ControlBox.BeginParameterDownload();
                    if (!SResult.IsError)
                    {
                        using FileStream ssourcefile = new FileStream(aImagePath, FileMode.Open);

                        // A file longer or shorter than the device's expected length gives
                        // OUT_OF_RANGE and nothing is written.
                        if (ssourcefile.Length == iLengthOfHDDPar)
                        {
                            iNumberOfBytesRead = ssourcefile.Read(arrDataToDownloadInHDDPar, 0, iLengthOfHDDPar);
                            ssourcefile.Close();

                            // Uses the location-free Write overload, the counterpart of the Read
                            // used for the readback.
                            SResult = Comm.ControlBox.Write(arrDataToDownloadInHDDPar, 0, iLengthOfHDDPar);
                            if (!SResult.IsError)
                            {
                                // A write accepted with a different byte count gives
                                // PARAMETER_FILE_LENGTH and skips the readback.
                                if (SResult.AffectedDataBytesOrElements == iLengthOfHDDPar)
                                {
                                    {
                                        // Reading the image back lets the comparison below catch
                                        // data the device stored differently from what was sent.
                                        SResult = Comm.ControlBox.Read(out arrDataTemp, 0, iLengthOfHDDPar);

                                        if (!SResult.IsError)
                                        {
                                            if (SResult.AffectedDataBytesOrElements == iLengthOfHDDPar)
                                            {
                                                // The first differing byte sets
                                                // PARAMETER_FILE_DIFFERENT and ends the loop, so the
                                                // commit below is skipped.
                                                for (int j = 0; j <= iLengthOfHDDPar - 1; j++)
                                                {

                                                    if (arrDataTemp[j] != arrDataToDownloadInHDDPar[j])
                                                    {
                                                        SResult = new SCommunicationError(ECommunicationError.PARAMETER_FILE_DIFFERENT);
                                                        break;
                                                    }
                                                }

                                                if (!SResult.IsError)
                                                {
                                                    // Only a readback identical to the file reaches the
                                                    // commit, so the device never commits data that
                                                    // failed verification.
                                                    SResult = Comm.ControlBox.ParameterCommit(false);
                                                }
                                            }
                                            else
                                            {
                                                // A readback of the wrong size is reported as
                                                // PARAMETER_FILE_READBACK_LENGTH and the commit is
                                                // skipped.
                                                SResult = new(ECommunicationError.PARAMETER_FILE_READBACK_LENGTH);
                                            }
                                        }
                                    }

                                }
                                else
                                {
                                    SResult = new SCommunicationError(ECommunicationError.PARAMETER_FILE_LENGTH);
                                }

                            }
                        }
                        else
                        {
                            ssourcefile.Close();
                            SResult = new(ECommunicationError.OUT_OF_RANGE);
                        }
                    }
                }
                else
                {
                    SResult = new(ECommunicationError.ERROR_RESPONCE_FROM_HW);
                }
            }

            if (SResult.IsError) DisconnectInternal(true); else SResult = DisconnectInternal(true);

            return SResult;
        }
        #endregion 
    }
}
