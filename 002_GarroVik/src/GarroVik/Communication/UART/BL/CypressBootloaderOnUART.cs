/*
 * Drives a Cypress bootloader over a plain UART link: it configures the port for 19200 baud, even
 * parity, 8 data bits and one stop bit, then treats the device as reachable when a version read
 * succeeds. Static overloads take an explicit IPortWrapper, so a port can be configured and probed
 * without an instance. The instance methods pass their own Serial port to the same static code.
 * Logging funnels through three helper layers into Communication.ShowAndLogDebugMessage, tagged
 * with C_DEBUG_NAME and the current thread ID, with message text wrapped in Lazy<string>.
 */
using System;
using System.Linq;
using System.IO.Ports;
using System.ComponentModel;
using System.Runtime.CompilerServices;

using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Base.BL;

namespace GarroVik.Communication.UART.BL
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class CypressBootloaderOnUART : CypressBootloader
    {
        /// <summary>
        /// Tag that prefixes every log entry written by this class, so its messages can be told
        /// apart from other bootloader transports.
        /// </summary>
        private static string C_DEBUG_NAME = "CYPRESS_BL_UART";


        /// <summary>
        /// Instance entry point for logging; it supplies this object's Serial as the port
        /// identifier and forwards the caller-info values explicitly, so the logged file, member
        /// and line are those of the original caller, not of this helper.
        /// </summary>
        private void ShowAndLogDebugMessage(string s,
                                   EDebugLevel iDebugLevel,
                                   Exception? e = null,
                                   [CallerFilePath] string filePath = "",
                                   [CallerMemberName] string memberName = "",
                                   [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s,
                                   iDebugLevel,
                                   Serial,
                                   e,
                                   filePath,
                                   memberName,
                                   callingLineNum);
        }

        /// <summary>
        /// Wraps an already built string in a Lazy so that plain-string and deferred-string callers
        /// share the single final overload below.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(string s,
                                                   EDebugLevel iDebugLevel,
                                                   IPortIdentifier port,
                                                   Exception? e = null,
                                                   [CallerFilePath] string filePath = "",
                                                   [CallerMemberName] string memberName = "",
                                                   [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s),
                                   iDebugLevel,
                                   port,
                                   e,
                                   filePath,
                                   memberName,
                                   callingLineNum);
        }

        /// <summary>
        /// Final funnel for all logging in this class; the tag and thread ID are also passed as
        /// Lazy, so they are only produced when the Value of each Lazy is read.
        /// </summary>
        private static 
            void ShowAndLogDebugMessageStatic(Lazy<string> s,
                                              EDebugLevel iDebugLevel,
                                              IPortIdentifier port,
                                              Exception? e = null,
                                              [CallerFilePath] string filePath = "",
                                              [CallerMemberName] string memberName = "",
                                              [CallerLineNumber] int callingLineNum = -1)
        {
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME),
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
        /// Appends a hex dump of the data inside the Lazy, so the dump is only built when the
        /// message is read; for data {0x01, 0xAB} and s "Rx" the text becomes "Rx : 01-AB", and a
        /// null or zero-length array yields "Rx : null|empty".
        /// </summary>
        private void ShowAndLogDebugMessage(string s,
                                   EDebugLevel iDebugLevel,
                                   byte[]? data,
                                   [CallerFilePath] string filePath = "",
                                   [CallerMemberName] string memberName = "",
                                   [CallerLineNumber] int callingLineNum = -1)
        {

            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + ((data != null && data.Length > 0) ? BitConverter.ToString(data) : "null|empty")),
                                   iDebugLevel,
                                   Serial,
                                   null,
                                   filePath,
                                   memberName,
                                   callingLineNum);

        }



        #region constructors

        /// <summary>
        /// Contructor
        /// </summary>
        public CypressBootloaderOnUART(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance)
        {
            // Clears the CommunicationLayerLIN flag, so this instance is set up as a non-LIN UART
            // connection; both constructors do this after the base constructor has run.
            CommunicationLayerLIN = false;
        }

        /// <summary>
        /// Contructor
        /// </summary>
        public CypressBootloaderOnUART(IPortWrapper oSerialInterfaceInstance, Action<string>? dInfoUpdate, Action<int>? dPercentageUpdate)
            : base(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        {
            // Same flag as the other constructor; this overload also hands the progress and info
            // callbacks to the base class.
            CommunicationLayerLIN = false;
        }

        #endregion


        #region SerialInterfaceInits
        /// <summary>
        /// Inits the used serial interface
        /// </summary>
        public override SCommunicationError InitSerialInterface()
        {
            // Uses the timeouts held in the instance fields iTimeoutRead and iTimeoutWrite rather
            // than the static defaults of 100 and 50 ms.
            return InitSerialInterface(Serial, iTimeoutRead, iTimeoutWrite);
        }

        /// <summary>
        /// Inits the used serial interface
        /// </summary>
        public static SCommunicationError InitSerialInterface(IPortWrapper oSerialPort,
                                                              int iReadTimeout = 100,
                                                              int iWriteTimeout = 50)
        {
            // Both buffers are discarded before the line settings change, so no bytes sent or
            // received under earlier settings remain; any exception from these calls or setters is
            // logged as CRITICAL and returned as E_FAILED with the exception attached, and nothing
            // is rethrown.
            try
            {
                oSerialPort.DiscardOutBuffer();
                oSerialPort.DiscardInBuffer();

                oSerialPort.BaudRate = 19200;
                oSerialPort.Parity = Parity.Even;
                oSerialPort.DataBits = 8;
                oSerialPort.StopBits = StopBits.One;

                oSerialPort.ReadTimeout = iReadTimeout;
                oSerialPort.WriteTimeout = iWriteTimeout;

                oSerialPort.ActivePortMode = EPortMode.NONE;
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessageStatic($"{nameof(InitSerialInterface)}()",
                                             EDebugLevel.CRITICAL,
                                             oSerialPort,
                                             e:e);

                return new SCommunicationError(ECommunicationError.E_FAILED, e);
            }

            return new SCommunicationError(ECommunicationError.E_SUCCESS);
        }

        #endregion


        #region Communication
        public override bool IsAlive()
        {
            return base.IsAlive();
        }

        private static bool IsAlive(IPortWrapper oSerial)
        {
            // Calls InitSerialInterface without timeouts, so the port falls back to 100 ms read
            // and 50 ms write; a failed init reports the device as not alive without sending
            // anything.
            if (InitSerialInterface(oSerial).IsError)
                return false;

            return IsOnline(oSerial);
        }

        protected override bool IsOnline()
        {
            return IsOnline(Serial);
        }

        private static bool IsOnline(IPortWrapper oSerial)
        {
            // These initial values are only placeholders; ReadVersion overwrites sErrno and both
            // versions, and only the error state is used.
            SCommunicationError sErrno = new SCommunicationError(ECommunicationError.E_SUCCESS);
            Version currVersion = new Version(0, 0);
            Version currBootloaderFwVersion = new Version(0, 0);

            // try to read the version from device
            sErrno = ReadVersion(oSerial, out currVersion, out currBootloaderFwVersion);

            // The device counts as online exactly when the version read reports no error; the
            // version numbers themselves are not checked.
            if (sErrno.IsError)
                return false;

            return true;
        }

        /// <summary>
        /// Sets the two communication timeouts
        /// </summary>
        protected override void SetCommunicationTimeout(int iLinesToSend)
        {
            // no implementation needed
        }

        #endregion Communication
    }
}
