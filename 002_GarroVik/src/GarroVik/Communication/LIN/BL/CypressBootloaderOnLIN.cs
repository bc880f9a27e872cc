using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.Communication.Wrapper.LIN.DataTypes;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO.Ports;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Wrapper.Base.DataTypes;

namespace GarroVik.Communication.LIN.BL
{
    /// <summary>
    /// Cypress bootloader class for LOGIClink communication via LIN.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class CypressBootloaderOnLIN : GarroVik.Communication.Base.BL.CypressBootloader
    {
        private static string C_DEBUG_NAME = "CYPRESS_BL_LIN";

        /// <summary>
        /// //Approximate time per package transfer in milliseconds
        /// </summary>
        private const int PACKAGES_PROCEDURE_TIME = 450;

        #region Debug-Utility

        /// <summary>
        /// Log(only if enabled in settings) and show a debug message in the Debug-GUI (only if enabled with defines or the settings)
        /// </summary>
        /// <param name="s">Debug-string</param>
        /// <param name="iDebugLevel">debug-relevance</param>
        /// <param name="e">Exception</param>
        private void ShowAndLogDebugMessage(String s, EDebugLevel iDebugLevel, Exception e = null,
           [CallerFilePath] String filePath = "", [CallerMemberName] String memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Static-helper function. Log(only if enabled in settings) and show a debug message in the Debug-GUI (only if enabled with defines or the settings)
        /// </summary>
        /// <param name="s">Debug-string</param>
        /// <param name="iDebugLevel">debug-relevance</param>
        /// <param name="port">related serial-communication instance</param>
        /// <param name="e">Exception</param>
        private static void ShowAndLogDebugMessageStatic(String s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
           [CallerFilePath] String filePath = "", [CallerMemberName] String memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wrapping the text in Lazy lets both overloads share a single path to the logger.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Static-helper function. Log(only if enabled in settings) and show a debug message in the Debug-GUI (only if enabled with defines or the settings)
        /// </summary>
        /// <param name="s">Debug-string</param>
        /// <param name="iDebugLevel">debug-relevance</param>
        /// <param name="port">related serial-communication instance</param>
        /// <param name="e">Exception</param>
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
           [CallerFilePath] String filePath = "", [CallerMemberName] String memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The debug name and thread ID are also passed lazily, so they are only read if the
            // message is logged or shown.
            Communication.ShowAndLogDebugMessage(new Lazy<String>(() => C_DEBUG_NAME),
                  new Lazy<String>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Log(only if enabled in settings) and show a debug message in the Debug-GUI (only if enabled with defines or the settings)
        /// </summary>
        /// <param name="s">Debug-string</param>
        /// <param name="iDebugLevel">debug-relevance</param>
        /// <param name="data">byte-array to be logged</param>
        private void ShowAndLogDebugMessage(String s, EDebugLevel iDebugLevel, byte[] data,
           [CallerFilePath] String filePath = "", [CallerMemberName] String memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The byte array is turned into a hex string only when the message is actually
            // evaluated, and a null or empty array is logged as "null|empty".
            ShowAndLogDebugMessageStatic(new Lazy<String>(() => { return s + " : " + ((data == null || data.Length == 0) ? "null|empty" : BitConverter.ToString(data)); }),
               iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
        }

        #endregion

        /// <summary>
        /// Constructor - SerialCommunicationInterface is an object which implements the serial communication interface.
        /// </summary>
        public CypressBootloaderOnLIN(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance)
        {
            // This marks the base bootloader as running over the LIN layer rather than a plain
            // serial port.
            CommunicationLayerLIN = true;
        }

        /// <summary>
        /// Constructor - SerialCommunicationInterface is an object which implements the serial communication interface.
        /// </summary>
        public CypressBootloaderOnLIN(IPortWrapper oSerialInterfaceInstance, Action<String> dInfoUpdate, Action<int> dPercentageUpdate) : base(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        {
            // This has the same LIN-layer flag as the other constructor, so both ways of building
            // the object behave the same.
            CommunicationLayerLIN = true;
        }

        /// <summary>
        /// Inits the serial interface to the bootloader required values.
        /// </summary>
        /// <returns>Communication error value</returns>
        public override SCommunicationError InitSerialInterface()
        {
            return InitSerialInterface(Serial, iTimeoutRead, iTimeoutWrite);
        }

        /// <summary>
        /// Inits the serial interface to the bootloader required values.
        /// </summary>
        /// <returns>Communication error value</returns>
        public static SCommunicationError InitSerialInterface(IPortWrapper oSerialPort, int iReadTimeout = 100, int iWriteTimeout = 50)
        {
            SCommunicationError oError;

            try
            {
                // Both buffers are cleared first, so bytes left from earlier LIN traffic are not
                // read as bootloader replies after the switch.
                oSerialPort.DiscardOutBuffer();
                oSerialPort.DiscardInBuffer();

                // Set serial interface settings
                oSerialPort.BaudRate = 19200;
                oSerialPort.Parity = Parity.Even;
                oSerialPort.DataBits = 8;
                oSerialPort.StopBits = StopBits.One;

                // The timeouts are applied before the mode switch. The static overload defaults to
                // 100 ms read and 50 ms write, while the instance overload passes the instance's
                // own values.
                oSerialPort.ReadTimeout = iReadTimeout;
                oSerialPort.WriteTimeout = iWriteTimeout;
                // The cast assumes the port is a shared LIN adapter; any other wrapper throws
                // here, and the catch below reports that as INVALID_OPERATION.
                oError = ((ISharedPortWrapperLIN)oSerialPort).SwitchMode(ELINType.UART);
                // Any failure to switch is reported as UART_MODE_ERROR, and the error from
                // SwitchMode is not passed on. The port mode below is then left unchanged.
                if (oError.IsError) {
                    oError = new SCommunicationError(
                           ECommunicationError.UART_MODE_ERROR
                         );
                    return oError;
                }

                // The mode is recorded only after the adapter has switched to UART, so a failed
                // switch never marks the port as being in bootloader mode.
                oSerialPort.ActivePortMode = EPortMode.BABYLIN_UART_HS_BOOTLOADER;
            }
            catch (Exception ex)
            {
                ShowAndLogDebugMessageStatic("InitSerialInterface()", EDebugLevel.CRITICAL, oSerialPort, ex);
                oError = new SCommunicationError(ECommunicationError.INVALID_OPERATION, ex);
                return oError;
            }

            // A default error value means success.
            return new SCommunicationError();
        }

        public override bool IsAlive()
        {
            return base.IsAlive();
        }

        /// <summary>
        /// Check if the bootloader is connected with the serial interface.
        /// </summary>
        /// <param name="oSerial">related serial-communication instance</param>
        /// <returns>true - if the bootloader responded</returns>
        private static bool IsAlive(IPortWrapper oSerial)
        {
            // The port is reconfigured before the probe, so a failed UART switch counts as "not
            // alive" without sending anything.
            if (InitSerialInterface(oSerial).IsError)
            {
                return false;
            }

            return IsOnline(oSerial);
        }

        protected override bool IsOnline()
        {
            return IsOnline(Serial);
        }

        /// <summary>
        /// Check if the bootloader is connected with the serial interface.
        /// </summary>
        /// <param name="oSerial">related serial-communication instance</param>
        /// <returns>true - if the bootloader responded</returns>
        private static bool IsOnline(IPortWrapper oSerial)
        {
            SCommunicationError oInternalCommunicationError = new SCommunicationError();

            //In Bootloader Mode
            Version oCyBLD_AppVersion = new Version(0, 0);
            Version oCyB_BootloadableProjectId = new Version(0, 0);

            // Try to read the version information from the bootloader device
            oInternalCommunicationError = ReadVersion(oSerial,
               out oCyBLD_AppVersion,
               out oCyB_BootloadableProjectId
               );

            if (oInternalCommunicationError.IsError)
            {
                return false;
            }

            return true;
        }

        protected override void SetCommunicationTimeout(int iLinesToSend)
        {
            int iTimeout = 0;

            // Only a shared LIN adapter takes a transfer timeout; on any other port wrapper the
            // timeout is left unchanged.
            if (!(Serial is ISharedPortWrapperLIN))
            {
                return;
            }

            //Approximate time per package transfer in milliseconds
            iTimeout = (iLinesToSend * PACKAGES_PROCEDURE_TIME);
            ((ISharedPortWrapperLIN)Serial).SetCommunicationTimeout((int)Math.Round(iTimeout / 1000.0) + 5);
        }
    }
}
