/*
 * Adapts the shared bootloader flow to an LD target reached through a LIN adapter. The
 * constructors fix the error reply byte, the empty-page flag and the page base address.
 * InitSerialInterface puts the port into a 2400 baud 8N1 UART bootloader mode, and does so only
 * once. TransferRawPacket then performs each write, pause and read exchange, and the reset-vector
 * step reports success without sending anything. All debug output goes through one static overload
 * that adds this class's debug tag and the thread ID and carries the message as a Lazy, so the
 * text is built only when its value is read.
 */
using System;
using System.IO.Ports;
using System.Threading;
using System.Windows.Forms;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.Communication.Wrapper.LIN.DataTypes;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Base;

namespace GarroVik.Communication.LIN.BL
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LDBootloaderOnLIN : LDBootloader
    {
        /// <summary>
        /// Caller-info values captured here are passed on explicitly; without that, the static
        /// overload would record this helper as the caller instead of the real call site.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null,
            [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port,
            Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the plain string in a Lazy so that string and byte-array messages share a
            // single logging path.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => { return s; }), iDebugLevel, port, e, filePath,
                memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port,
            Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            S_DEBUG.ShowAndLogDebugMessage(new Lazy<string>(() => { return C_DEBUG_NAME; }),
                new Lazy<string>(() => { return S_DEBUG.GetThreadID(); }), s, iDebugLevel, port, e, filePath, memberName,
                callingLineNum);
        }

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Concatenation and hex formatting run inside the lambda, so they cost nothing unless
            // the value is read; e.g. "RX" with {0x01, 0xAB} gives "RX : 01-AB", while null or
            // zero-length data gives "RX : null|empty".
            ShowAndLogDebugMessageStatic(
                new Lazy<string>(() => { return s + " : " + (data != null && data.Length > 0 ? BitConverter.ToString(data) : "null|empty"); }),
                iDebugLevel,
                Serial, null, filePath, memberName, callingLineNum);
        }        
        #region construct./destroy

        public LDBootloaderOnLIN(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance)
        {
            // Both constructors must set these same three values; they run after the base
            // constructor and so replace anything it assigned.
            CMD_BOOTLOADER_ERROR = new byte[] { 0x55 };
            FlashEmptyPages = true;
            BaseAddressForPageNum = 0x8400;
        }

        public LDBootloaderOnLIN(IPortWrapper oSerialInterfaceInstance, Action<string> dInfoUpdate,
            Action<int> dPercentageUpdate) : base(
            oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        {
            CMD_BOOTLOADER_ERROR = new byte[] { 0x55 };
            FlashEmptyPages = true;
            BaseAddressForPageNum = 0x8400;
        }

        #endregion

        #region methods

        public override EBootloaderClasses GetDeviceType()
        {
            return EBootloaderClasses.LD_LIN__R8C_STM32_FM4_STM8;
        }

        public override SCommunicationError InitSerialInterface()
        {
            try
            {
                // Returning early when the mode is already active skips the buffer discards and
                // reconfiguration, so repeated calls do not flush pending bytes.
                if (Serial.ActivePortMode == EPortMode.BABYLIN_UART_HS_BOOTLOADER)
                    return new SCommunicationError(ECommunicationError.NONE);

                // init serial interface
                Serial.DiscardOutBuffer();
                Serial.DiscardInBuffer();
                Serial.BaudRate = 2400;
                Serial.Parity = Parity.None;
                Serial.DataBits = 8;
                Serial.StopBits = StopBits.One;
                Serial.ReadTimeout = iTimeoutRead;
                Serial.WriteTimeout = iTimeoutWrite;
                // The cast requires Serial to implement ISharedPortWrapperLIN; if it does not, the
                // InvalidCastException is caught below and reported as UNKNOWN_ERROR.
                if (((ISharedPortWrapperLIN)Serial).SwitchMode(ELINType.UART).IsError)
                    return new SCommunicationError(ECommunicationError.CAN_NOT_SWITCH_TO_UART_MODE);
                // The mode flag is set only after SwitchMode succeeds, so a failed switch leaves
                // it unset and the next call retries the full setup.
                Serial.ActivePortMode = EPortMode.BABYLIN_UART_HS_BOOTLOADER;

            }
            catch (Exception e)
            {
                // Any exception during setup is logged as critical and returned with the exception
                // attached, not rethrown.
                ShowAndLogDebugMessage("InitSerialInterface()", EDebugLevel.CRITICAL, e);
                return new SCommunicationError(ECommunicationError.UNKNOWN_ERROR, e);
            }

            return new SCommunicationError(ECommunicationError.NONE);
        }
        
        internal override SCommunicationError TransferRawPacket(byte[] aPacketToSend, int iBytesToSend,
            out byte[] aPacketToReceive, int iBytesToReceive)
        {
            // There is no try/catch here, so exceptions from Write or Read reach the caller
            // directly.
            Serial.Write(aPacketToSend, 0, iBytesToSend);
            // A fixed 20 ms wait separates every write from its read.
            Thread.Sleep(20);
            // A negative Read result is a port error; otherwise the count in the result is the
            // length of the received array, not iBytesToReceive, and an empty array counts as a
            // failed transmission.
            if (((ISharedPortWrapperLIN)Serial).Read(out aPacketToReceive, 0, iBytesToReceive) < 0)
                return new SCommunicationError(ECommunicationError.SERIAL_PORT_ERROR);
            if (aPacketToReceive.Length > 0)
                return new SCommunicationError(ECommunicationError.NONE, aPacketToReceive.Length);
            else
                return new SCommunicationError(ECommunicationError.SERIAL_PORT_ERROR_TRANSMISSION);
        }

        /// <summary>
        /// All parameters are ignored and a zero count is returned, so callers see success without
        /// any flash write.
        /// </summary>
        public override SCommunicationError WriteResetVector(byte[] btarFlashData, int iTimeout, EEndian oEndian,
            int iStartOffset, int iPageSize)
        {
            //no reset vector for LD!!
            return new SCommunicationError(ECommunicationError.NONE, 0);
        }


        #endregion

        #region properties

        /// <summary>
        /// Passed as the first Lazy to S_DEBUG, tagging every log line from this class.
        /// </summary>
        private static string C_DEBUG_NAME = "LD_BL_LIN";

        #endregion

    }
}
