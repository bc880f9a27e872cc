/*
 * Drives a serial-attached adapter through a fixed byte-command protocol. Each command method
 * clears the port buffers, writes a command frame, polls until the expected answer length is
 * queued and compares the answer byte by byte against a constant. Connect configures the port
 * through InitSerialInterface, forces USB2MIXED via SwitchMode, then sends the connect frame and
 * records the outcome on a SerialPortWrapper. SwitchMode can chain into SwitchHSMode when a bus
 * sub-mode is requested. All exchanges share WaitForBytesReceived and the static debug helper, and
 * caught exceptions are logged and returned as SCommunicationError values (a bool for Connect)
 * rather than rethrown.
 */
using System;
using System.Linq;
using System.Text;

using System.ComponentModel;

using GarroVik.Communication.Base.CB;

using GarroVik.Communication.Base.DataTypes;

using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.UART;

using GarroVik.Communication.Wrapper.Interfaces;

using System.Runtime.CompilerServices; //--------CallerMemberName CallerLineNumber
using GarroVik.Communication.Base.DataTypes.Debug;
using static GarroVik.Communication.Base.S_DEBUG;

namespace GarroVik.Communication.Wrapper.Adapter
{ 
    /// <summary>
    /// All members are static and the class keeps no per-port state of its own; Connect records its
    /// outcome on the port wrapper instead.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class USB2LOGICdrive
    {
        /// <summary>
        /// TIMEOUT_READ is also the fixed deadline in WaitForBytesReceived, which compares it
        /// against elapsed milliseconds and ignores the read timeout passed to InitSerialInterface.
        /// </summary>
        protected const int TIMEOUT_READ = 100;
        protected const int TIMEOUT_WRITE = 100;

        /// <summary>
        /// Poll interval in milliseconds for WaitForBytesReceived; against the 100 ms deadline that
        /// gives roughly twenty checks of BytesToRead before a timeout.
        /// </summary>
        private const int RECEIVE_THREAD_SLEEP_TIME_STATIC = 5;

        /// <summary>
        /// Passed as the first debug text by ShowAndLogDebugMessageStatic to tag messages from this
        /// class.
        /// </summary>
        static string C_DEBUG_NAME = "USB2LOGICDRIVE";
        #region DebugHelper

        /// <summary>
        /// Lets the static methods log through ShowAndLogDebugMessage; the texts are wrapped in
        /// Lazy so they are only built if that call reads their Value, and the caller attributes
        /// supply the calling file, member and line unless given explicitly.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(string s,
                                                         GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel iDebugLevel,
                                                         IPortIdentifier port,
                                                         Exception e = null,
                                                         [CallerFilePath] string filePath = "",
                                                         [CallerMemberName] string memberName = "",
                                                         [CallerLineNumber] int callingLineNum = -1)
        {

            ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), //For debug
                                   new Lazy<string>(() => GetThreadID()),
                                   new Lazy<string>(() => s),
                                   iDebugLevel,
                                   port,
                                   e,
                                   filePath,
                                   memberName,
                                   callingLineNum);
 
        } 
        #endregion


        //USB2LOGICDRIVE only has DTR ... No XON/XOFF and no RTS
        public static SCommunicationError InitSerialInterface(IPortWrapper oSerialPort, int iReadTimeout = TIMEOUT_READ, int iWriteTimeout= TIMEOUT_WRITE)
        {
            // Any exception from a discard or a property setter ends the setup at that point,
            // leaves the settings made before it in place, logs at CRITICAL and returns
            // INIT_SERIALINTERFACE_NOK carrying the exception.
            try
            {
                // Buffers are cleared before the settings change so no bytes from an earlier
                // exchange stay queued for the next command.
                oSerialPort.DiscardOutBuffer();
                oSerialPort.DiscardInBuffer();

                //baudrate is don't care at USB2LOGICdrive
                oSerialPort.DtrEnable = false;

                // Frame format applied here: 115200 baud, 8 data bits, even parity and one stop
                // bit.
                oSerialPort.BaudRate = 115200;
                oSerialPort.Parity = System.IO.Ports.Parity.Even;

                oSerialPort.DataBits = 8;
                oSerialPort.StopBits = System.IO.Ports.StopBits.One;

                // These timeouts govern the port's own Read and Write calls; the waiting in
                // WaitForBytesReceived is bounded separately by TIMEOUT_READ.
                oSerialPort.ReadTimeout = iReadTimeout;
                oSerialPort.WriteTimeout = iWriteTimeout;
            }
            catch (System.Exception e)
            {
                ShowAndLogDebugMessageStatic("InitSerialInterface()", EDebugLevel.CRITICAL, oSerialPort, e);
                return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__INIT_SERIALINTERFACE_NOK, e);
            }

            return new SCommunicationError(ECommunicationError.CS_OK);
        }

        //Attention. After this command is send, the driver will be in an undefined mode and we dont know, if it will respond with CF FB 
        //if it was send without CRC-Byte
        //It will respond if it send with CRC and then in USB2LOGICDRIVE mode
        public static bool Connect(IPortWrapper oSerial)
        {
            // Status starts at -1 and only becomes 0 when a complete, matching answer is read, so
            // every other path, including an unsupported port type, makes Connect return false.
            Int32 Status = -1; //Error
            Byte[] CMDBytes;
            // Sized to the expected answer, but Read's out parameter replaces it with the array
            // the port returns.
            byte[] ReceiveBufferBytes = new byte[POSITIVE_RESPONSE_ON_CONNECT.Length];
            byte[] CorrectAnswer = POSITIVE_RESPONSE_ON_CONNECT;
            bool IsEqual = false;
            bool IsUSB2LOGICDriveInterface = false;

            // Only serial and multiplex port types are probed; any other type skips all I/O and
            // the finally block, and false is returned with the port untouched.
            if ((oSerial.PortType == EPortType.SERIALPORT) || (oSerial.PortType == EPortType.MULTIPLEX)|| (oSerial.PortType == EPortType.MULTIPLEX_HEATER))
            {

                // The port is configured and the adapter switched to USB2MIXED before the connect
                // frame is sent; Connect decides success only from the answer to its own frame.
                InitSerialInterface(oSerial);

                //Je nach Firmwareversion verhält sich der Connect anders 
                //0.5B -> Answer after Connect in HS-Bus Modus
                //0.5C -> Connect after power-up works in HS-Bus Modus and in CAN'Sniffer Mode. After switching to one of the two modes once, we experience strange behaviour.

                SwitchMode(oSerial, EUSB2LogicDriveMode.USB2MIXED);

                CMDBytes = SUSB2LogicDriveModeSend.USB2LOGICDRIVE_CONNECT;

                // ActivePortMode is reset to NONE before the connect exchange, whatever its
                // outcome.
                oSerial.ActivePortMode = EPortMode.NONE;

                try
                {
                    // Clearing both buffers keeps the SwitchMode acknowledgement or other stale
                    // bytes from being taken as the connect answer.
                    oSerial.DiscardInBuffer();
                    oSerial.DiscardOutBuffer();

                    oSerial.Write(CMDBytes, 0, CMDBytes.Length);

                    // A negative value means fewer than CorrectAnswer.Length (fourteen) bytes
                    // arrived within TIMEOUT_READ; this early return still runs the finally block,
                    // so the port is marked as not being the adapter.
                    if (WaitForBytesReceived(CorrectAnswer.Length, oSerial) < 0)
                    {
                        return false;
                    }

                    if (oSerial.BytesToRead >= CorrectAnswer.Length)
                    {
                        Status = oSerial.Read(out ReceiveBufferBytes, 0, ReceiveBufferBytes.Length);

                        // Status holds the byte count Read reported; only a full-length read is
                        // compared.
                        if (Status >= ReceiveBufferBytes.Length)
                        {
                            IsEqual = true;

                            // The loop checks every position without breaking, so a single
                            // differing byte leaves IsEqual false.
                            for (int i = 0; i < ReceiveBufferBytes.Length; i++)
                            {
                                if (ReceiveBufferBytes[i] != CorrectAnswer[i])
                                {
                                    IsEqual = false;
                                }
                            }

                            if (IsEqual)
                            {
                                // Status 0 is the only value that makes the final comparison true.
                                Status = 0;
                                IsUSB2LOGICDriveInterface = true;
                            }
                        }
                    }
                    else
                    {
                        Status = -1;
                    }
                }
                catch (System.Exception e)
                {
                    // Exceptions from discard, write or read are logged and turn into false; the
                    // finally block still records the flag as false.
                    ShowAndLogDebugMessageStatic("Connect()", EDebugLevel.CRITICAL, oSerial, e);
                    return false;
                }
                finally
                {
                    // Exact type comparison, so a subclass of SerialPortWrapper is not marked. The
                    // flag is written on the success, mismatch, timeout and exception paths alike,
                    // so a failed Connect clears an earlier true value.
                    if (oSerial.GetType() == typeof(SerialPortWrapper))
                    {
                        ((SerialPortWrapper)oSerial).IsUSB2LOGICdrive = IsUSB2LOGICDriveInterface; //This is to mark the Port, to have USB2LOGicDrive Capability and special Command acceptance (port related not XCP object related) 
                    }
                }
 
            }
            // Reached with Status not 0 after a short or mismatching read, or when the port-type
            // check fails.
            return Status == 0;
        }

        /// <summary>
        /// Two-byte acknowledgement expected after mode, filter, HS bus mode and restart broadcast
        /// commands.
        /// </summary>
        static readonly Byte[] POSITIVE_RESPONSE_ON_COMMAND = new Byte[] { 0xCF, 0xFC };
        /// <summary>
        /// Expected reply to USB2LOGICDRIVE_CONNECT; Connect sizes its receive buffer and its wait
        /// from this length.
        /// </summary>
        static readonly Byte[] POSITIVE_RESPONSE_ON_CONNECT = new Byte[] { 0x75, 0x73, 0x62, 0x32, 0x6c, 0x6f, 0x67, 0x69, 0x63, 0x64, 0x72, 0x69, 0x76, 0x65 }; //"usb2logicdrive"
        /// <summary>
        /// Each value selects one frame in SUSB2LogicDriveModeSend through the switch in
        /// SwitchMode; a new value needs a matching case there, otherwise SwitchMode returns the
        /// PARAM_SWITCHMODE error.
        /// </summary>
        public enum EUSB2LogicDriveMode
        {
            USB2CAN,
            USB2XCP,
            USB2HSBUS,
            USB2MIXED,
            CAN_SNIFFER,
            USB2HSBOOTLOADER,
            USB2PSBOOTLOADER,
            USB2HSEMULATION,
            USB2HSEMULATION_CANSNIFFER
        }
        /// <summary>
        /// The frames are public static arrays passed directly to Write, so a change to any element
        /// alters what every later call sends.
        /// </summary>
        public struct SUSB2LogicDriveModeSend
        {
            public static byte[] USB2LOGICDRIVE_CONNECT = new byte[] { 0xCF, 0x04, 0xD3 };
            public static byte[] USB2CAN                = new byte[] { 0xCF, 0x03, 0x00, 0xD2 };
            public static byte[] USB2XCP                = new byte[] { 0xCF, 0x03, 0x01, 0xD3 };
            public static byte[] USB2HSBUS              = new byte[] { 0xCF, 0x03, 0x02, 0xD4 };
            public static byte[] USB2MIXED              = new byte[] { 0xCF, 0x03, 0x03, 0xD5 };
            public static byte[] CAN_SNIFFER            = new byte[] { 0xCF, 0x03, 0x04, 0xD6 };
            public static byte[] CAN_SNIFFER_ALTERNATIVE = new byte[] { 0xCF, 0x42, 0x42, 0x42, 0x95 };
            public static byte[] USB2HSBOOTLOADER       = new byte[] { 0xCF, 0x3, 0x05, 0xD7 };
            public static byte[] USB2PSBOOTLOADER       = new byte[] { 0xCF, 0x3, 0x06, 0xD8 };
            public static byte[] USB2HSEMULATION        = new byte[] { 0xCF, 0x3, 0x07, 0xD9 };
            public static byte[] USB2HSEMULATION_CANSNIFFER = new byte[] { 0xCF, 0x3, 0x08, 0xDA };
        }

        /// <summary>
        /// Overload that switches the mode without sending an HS bus sub-mode.
        /// </summary>
        public static SCommunicationError SwitchMode(IPortWrapper oSerial, EUSB2LogicDriveMode enMode)
        {
            return SwitchMode(oSerial, enMode, EUSB2LogicDriveHSBusMode.NONE);
        }
        /// <summary>
        /// Sends the frame for enMode and checks for the two-byte acknowledgement; only after that,
        /// and only for USB2HSBOOTLOADER, USB2PSBOOTLOADER or USB2HSBUS with a sub-mode other than
        /// NONE, it sends the sub-mode command and returns that call's result. Example: USB2HSBUS
        /// with HANDSET sends the USB2HSBUS frame, then HSBUS_HANDSET; USB2CAN with HANDSET sends
        /// only the USB2CAN frame and ignores the sub-mode.
        /// </summary>
        public static SCommunicationError SwitchMode(IPortWrapper oSerial, EUSB2LogicDriveMode enMode, EUSB2LogicDriveHSBusMode enHSBusMode)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.CS_OK); //No error yet
            Byte[] CMDBytes;
            byte[] ReceiveBufferBytes = new byte[POSITIVE_RESPONSE_ON_COMMAND.Length];
            byte[] CorrectAnswer = POSITIVE_RESPONSE_ON_COMMAND;

            bool IsEqual = false; 

            switch (enMode)
            {
                case EUSB2LogicDriveMode.USB2CAN:
                    CMDBytes = SUSB2LogicDriveModeSend.USB2CAN;
                    break;
                case EUSB2LogicDriveMode.USB2XCP:
                    CMDBytes = SUSB2LogicDriveModeSend.USB2XCP;
                    break;
                case EUSB2LogicDriveMode.USB2HSBUS:
                    CMDBytes = SUSB2LogicDriveModeSend.USB2HSBUS;
                    break;
                case EUSB2LogicDriveMode.USB2MIXED:
                    CMDBytes = SUSB2LogicDriveModeSend.USB2MIXED;
                    break;
                case EUSB2LogicDriveMode.CAN_SNIFFER:
                    CMDBytes = SUSB2LogicDriveModeSend.CAN_SNIFFER;
                    break;
                case EUSB2LogicDriveMode.USB2HSBOOTLOADER:
                    CMDBytes = SUSB2LogicDriveModeSend.USB2HSBOOTLOADER;
                    break;
                case EUSB2LogicDriveMode.USB2PSBOOTLOADER:
                    CMDBytes = SUSB2LogicDriveModeSend.USB2PSBOOTLOADER;
                    break;
                case EUSB2LogicDriveMode.USB2HSEMULATION:
                    CMDBytes = SUSB2LogicDriveModeSend.USB2HSEMULATION;
                    break;
                case EUSB2LogicDriveMode.USB2HSEMULATION_CANSNIFFER:
                    CMDBytes = SUSB2LogicDriveModeSend.USB2HSEMULATION_CANSNIFFER;
                    break;
                default:
                    // Unknown enum values, such as a cast integer, are rejected before any byte is
                    // written.
                    return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SWITCH_MODE__PARAM_SWITCHMODE);
            }

            try
            {
                // Discarding first makes BytesToRead count only the answer to this command.
                oSerial.DiscardInBuffer();
                oSerial.DiscardOutBuffer();
                oSerial.Write(CMDBytes, 0, CMDBytes.Length);

                // A timeout returns at once with its own error code, without reading whatever part
                // of the answer arrived.
                if (WaitForBytesReceived(CorrectAnswer.Length, oSerial) < 0)
                {
                    return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SWITCH_MODE__TIMEOUT);
                }

                // Too few bytes queued, a short read and wrong bytes all map to
                // NO_CORRECT_RESPONSE, so callers cannot tell these three cases apart.
                if (oSerial.BytesToRead >= CorrectAnswer.Length)
                {

                    if (oSerial.Read(out ReceiveBufferBytes, 0, ReceiveBufferBytes.Length) >= ReceiveBufferBytes.Length)
                    {
                        IsEqual = true;

                        for (Int32 i = 0; i < ReceiveBufferBytes.Length; i++)
                        {
                            if (ReceiveBufferBytes[i] != CorrectAnswer[i])
                            {
                                IsEqual = false;
                            }
                        }


                        if (IsEqual)
                        {
                            // The single | operators evaluate all three comparisons, with the same
                            // result as ||; the sub-mode step is skipped when enHSBusMode is NONE,
                            // which is what the two-argument overload passes.
                            if (((enMode == EUSB2LogicDriveMode.USB2HSBOOTLOADER) |
                                 (enMode == EUSB2LogicDriveMode.USB2PSBOOTLOADER) |
                                 (enMode == EUSB2LogicDriveMode.USB2HSBUS)) && (enHSBusMode != EUSB2LogicDriveHSBusMode.NONE)
                               )
                            {
                                // A failure in the sub-mode step becomes the result of SwitchMode
                                // even though the main mode switch was acknowledged.
                                oError = SwitchHSMode(oSerial, enHSBusMode);
                            }
                            else
                            {
                                oError = new SCommunicationError(ECommunicationError.CS_OK);
                            }
                        }
                        else
                        {
                            //No correct positive response - should not happen, but think of cable connection problems
                            oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SWITCH_MODE__NO_CORRECT_RESPONSE);
                        }
                    }
                    else //No right number of Bytes received - should not happen, but think of cable connection problems
                    {
                        oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SWITCH_MODE__NO_CORRECT_RESPONSE);
                    }
                }
                else//Too less Bytes on bus
                {
                    oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SWITCH_MODE__NO_CORRECT_RESPONSE); //Too less Bytes received
                }
            }
            catch (System.Exception e)
            {
                // Serial I/O exceptions are logged at CRITICAL and wrapped with the exception in
                // SWITCH_MODE__R_SERIALIO_NOK.
                ShowAndLogDebugMessageStatic("SwitchUSB2LOGICdriveMode()", EDebugLevel.CRITICAL, oSerial, e);
                return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SWITCH_MODE__R_SERIALIO_NOK, e);
            }

            return oError;
        }

        #region FILTER
        /// <summary>
        /// Each value maps to one frame in SUSB2LogicDriveFilterSend via the switch in SetFilter.
        /// </summary>
        public enum EUSB2LogicDriveFilter
        {
            CLEAR_WHITELIST,
            XCP_RX,
            CLEAR_WHITEBLACKLISTS
        }

        /// <summary>
        /// These frames are sent exactly as they stand; SetFilter appends nothing to them.
        /// </summary>
        public struct SUSB2LogicDriveFilterSend
        {
            public static byte[] FILTER_CLEAR_WHITELIST = new byte[] { 0xCF, 0x6, 0x00, 0xD5 };
            public static byte[] FILTER_XCP_RX = new byte[] { 0xCF, 0x5, 0x64, 0x00, 0x00, 0x38 };
            public static byte[] FILTER_CLEAR_WHITEBLACKLISTS = new byte[] { 0xCF, 0x6, 0x00, 0xD5 };
        }

        /// <summary>
        /// Same exchange as SwitchMode with a filter frame: unknown values are rejected before I/O,
        /// no acknowledgement within TIMEOUT_READ gives SET_FILTER__TIMEOUT, a short or mismatching
        /// answer gives SET_FILTER__NO_CORRECT_RESPONSE and exceptions give
        /// SET_FILTER__R_SERIALIO_NOK.
        /// </summary>
        public static SCommunicationError SetFilter(IPortWrapper oSerial, EUSB2LogicDriveFilter enFilterType)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.CS_OK); //No error yet
            Byte[] CMDBytes;
            byte[] ReceiveBufferBytes = new byte[POSITIVE_RESPONSE_ON_COMMAND.Length];
            byte[] CorrectAnswer = POSITIVE_RESPONSE_ON_COMMAND;

            bool IsEqual = false;

            switch (enFilterType)
            {
                case EUSB2LogicDriveFilter.CLEAR_WHITELIST:
                    CMDBytes = SUSB2LogicDriveFilterSend.FILTER_CLEAR_WHITELIST;
                    break;
                case EUSB2LogicDriveFilter.XCP_RX:
                    CMDBytes = SUSB2LogicDriveFilterSend.FILTER_XCP_RX;
                    break;
                case EUSB2LogicDriveFilter.CLEAR_WHITEBLACKLISTS:
                    CMDBytes = SUSB2LogicDriveFilterSend.FILTER_CLEAR_WHITEBLACKLISTS;
                    break;
                default:
                    return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SET_FILTER__PARAM_FILTERTYPE);
            }

            try
            {
                oSerial.DiscardInBuffer();
                oSerial.DiscardOutBuffer();
                oSerial.Write(CMDBytes, 0, CMDBytes.Length);

                if (WaitForBytesReceived(CorrectAnswer.Length, oSerial) < 0)
                {
                    return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SET_FILTER__TIMEOUT);
                }

                if (oSerial.BytesToRead >= CorrectAnswer.Length)
                {

                    if (oSerial.Read(out ReceiveBufferBytes, 0, ReceiveBufferBytes.Length) >= ReceiveBufferBytes.Length)
                    {
                        IsEqual = true;

                        // Every byte is compared; any difference leads to the NO_CORRECT_RESPONSE
                        // result below.
                        for (Int32 i = 0; i < ReceiveBufferBytes.Length; i++)
                        {
                            if (ReceiveBufferBytes[i] != CorrectAnswer[i])
                            {
                                IsEqual = false;
                            }
                        }

                        if (IsEqual)
                        {
                            oError = new SCommunicationError(ECommunicationError.CS_OK);
                        }
                        else //No correct positive response - should not happen, but think of cable connection problems
                        {
                            oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SET_FILTER__NO_CORRECT_RESPONSE);
                        }
                    }
                    else//No right number of Bytes received - should not happen, but think of cable connection problems
                    {
                        oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SET_FILTER__NO_CORRECT_RESPONSE);
                    }
                }
                else
                {
                    oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SET_FILTER__NO_CORRECT_RESPONSE);
                }
            }
            catch (System.Exception e)
            {
                ShowAndLogDebugMessageStatic("SetUSB2LOGICdriveFilter()", EDebugLevel.CRITICAL, oSerial, e);
                return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SET_FILTER__R_SERIALIO_NOK, e);
            }

            return oError;
        } 
        #endregion

        public enum EUSB2LogicDriveHSBusMode // Mode is only adjusted if it is explicitly set, otherwise the made configurations from BTMH are being overwriten. So SwitchHSMode shall be called always when no handset exist.
        {
            NONE = 0,
            HANDSET,
            POWERSUPPLY
        }
        /// <summary>
        /// Frames used only by SwitchHSMode; there is none for NONE, so NONE is never sent.
        /// </summary>
        public struct SUSB2LogicDriveHSBusModeSend
        {
            public static byte[] HSBUS_HANDSET = new byte[] { 0xCF, 0x1, 0x1, 0xD1 };
            public static byte[] HSBUS_POWERSUPPLY = new byte[] { 0xCF, 0x1, 0x2, 0xD2 };
        }

        /// <summary>
        /// Only RESTART_ALL_MCDS has a frame; SendRestartBroadcast rejects the other values with
        /// the PARAM_RESTARTBROADCAST error.
        /// </summary>
        public enum EUSB2LogicDriveBroadcastRestartCMD
        {
            RESTART_ALL_MCDS = 0,

            // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
            FindControlbox = 28672,
            eStandard = 28673,
        }
        /// <summary>
        /// Three-byte header only; SendRestartBroadcast copies it into four bytes and fills the
        /// last byte with a checksum before sending.
        /// </summary>
        static readonly Byte[] SYSTEMRESTARTBROADCAST = new Byte[] { 0xCF, 0x08, 0x00 }; // only one command, no command parameter
        /// <summary>
        /// Sends the handset or power-supply bus command and checks for the two-byte
        /// acknowledgement; NONE or any other value returns PARAM_HSBUSMODE without writing.
        /// SwitchMode calls it after an acknowledged bus or bootloader switch, and it can also be
        /// called on its own.
        /// </summary>
        public static SCommunicationError SwitchHSMode(IPortWrapper oSerial, EUSB2LogicDriveHSBusMode enHSBusMode)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.CS_OK); //No error yet
            Byte[] CMDBytes;
            byte[] ReceiveBufferBytes = new byte[POSITIVE_RESPONSE_ON_COMMAND.Length];
            byte[] CorrectAnswer = POSITIVE_RESPONSE_ON_COMMAND;

            bool IsEqual = false;

            switch (enHSBusMode)
            {
                case EUSB2LogicDriveHSBusMode.HANDSET:
                    CMDBytes = SUSB2LogicDriveHSBusModeSend.HSBUS_HANDSET;
                    break;
                case EUSB2LogicDriveHSBusMode.POWERSUPPLY:
                    CMDBytes = SUSB2LogicDriveHSBusModeSend.HSBUS_POWERSUPPLY;
                    break;
                default:
                    return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SWITCH_HSMODE__PARAM_HSBUSMODE);
            }

            try
            {
                oSerial.DiscardInBuffer();
                oSerial.DiscardOutBuffer();
                oSerial.Write(CMDBytes, 0, CMDBytes.Length);

                // A timeout here gives SWITCH_HSMODE__TIMEOUT, which SwitchMode passes through as
                // its own result.
                if (WaitForBytesReceived(CorrectAnswer.Length, oSerial) < 0)
                {
                    return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SWITCH_HSMODE__TIMEOUT);
                }

                if (oSerial.BytesToRead >= CorrectAnswer.Length)
                {

                    if (oSerial.Read(out ReceiveBufferBytes, 0, ReceiveBufferBytes.Length) >= ReceiveBufferBytes.Length)
                    {
                        IsEqual = true;

                        for (Int32 i = 0; i < ReceiveBufferBytes.Length; i++)
                        {
                            if (ReceiveBufferBytes[i] != CorrectAnswer[i])
                            {
                                IsEqual = false;
                            }
                        }

                        // A wrong answer, too few bytes read or too few bytes on the bus each set
                        // an error result.
                        if (IsEqual)
                        {
                            oError = new SCommunicationError(ECommunicationError.CS_OK);
                        }
                        else //No correct positive response
                        {
                            oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SWITCH_HSMODE__NO_CORRECT_RESPONSE);
                        }
                    }
                    else //No right number of Bytes received
                    {
                        oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SWITCH_HSMODE__NO_CORRECT_RESPONSE);
                    }
                }
                else //Nothing or to less Bytes on bus
                {
                    oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SWITCH_HSMODE__NO_CORRECT_RESPONSE);
                }
            }
            catch (System.Exception e)
            {
                ShowAndLogDebugMessageStatic("SwitchUSB2LOGICdriveHSBusMode()", EDebugLevel.CRITICAL, oSerial, e);

                return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SWITCH_HSMODE__R_SERIALIO_NOK, e);
            }

            return oError;
        }

        /// <summary>
        /// Two-byte header to which SendSystemWakeUp appends a 16-bit time and a checksum.
        /// </summary>
        static readonly Byte[] CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE = new Byte[] { 0xCF, 0x2 };
        /// <summary>
        /// Acknowledgement expected after the wake-up frame.
        /// </summary>
        static readonly Byte[] CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER = new Byte[] { 0xCF, 0xFC };
        /// <summary>
        /// Builds a five-byte frame of header, time high byte, time low byte and checksum; clamping
        /// to 100..65535 keeps the time within the two bytes sent. Example: the default 65000 is
        /// 0xFDE8, so bytes 2 and 3 become 0xFD and 0xE8 on a little-endian machine, where
        /// BitConverter puts the low byte first.
        /// </summary>
        public static SCommunicationError SendSystemWakeUp(IPortWrapper oSerial, int iTime = 65000) //time is not really measured exactly equal to this time -> so do not use it to measure the time! 
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.CS_OK); //No error yet

            // Fixed at the answer length; the answer table is not used for sizing.
            Int32 ExpectedRetLenght = 2;
            byte[] ReceiveBufferBytes = new byte[ExpectedRetLenght];

            
            //Simple limit check..
            if(iTime < 100)
            {
                iTime = 100;
            }
            if (iTime > 65535)
            {
                iTime = 65535;
            }


            //iTime dependend. Header command and check sum calculation
            byte[] CMDBytes = CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE;
            // Array.Resize allocates a new five-byte array and copies the header into it, so the
            // shared static header stays two bytes long across calls.
            Array.Resize(ref CMDBytes, 5);
            // Index 1 of BitConverter's output is written first so the high byte of the time
            // precedes the low byte.
            CMDBytes[2] = BitConverter.GetBytes(iTime)[1];
            CMDBytes[3] = BitConverter.GetBytes(iTime)[0];

            // ControlBoxXCP.CalculateCheckSum gets the frame and a length one less than it, 4, and
            // its result fills the last byte.
            Byte Checksum = ControlBoxXCP.CalculateCheckSum(CMDBytes, CMDBytes.Length - 1);
            CMDBytes[4] = Checksum;

            try
            {
                oSerial.DiscardInBuffer();
                oSerial.DiscardOutBuffer();

                oSerial.Write(CMDBytes, 0, CMDBytes.Length);

                if (WaitForBytesReceived(ExpectedRetLenght, oSerial) < 0)
                {
                    return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SEND_SYSTEM_WAKE_UP__TIMEOUT);
                }

                // Unlike the mode and filter commands, this read must return exactly two bytes;
                // any other count is treated as no correct response.
                if (oSerial.Read(out ReceiveBufferBytes, 0, ExpectedRetLenght) == ExpectedRetLenght)
                {
                    // The single & evaluates both comparisons, with the same result as &&.
                    if ((ReceiveBufferBytes[0] == CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER[0]) &
                        (ReceiveBufferBytes[1] == CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER[1]))
                    {
                        oError = new SCommunicationError(ECommunicationError.CS_OK);
                    }
                    else //No error handling
                    {
                        oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SEND_SYSTEM_WAKE_UP__NO_CORRECT_RESPONSE);
                    }
                }
                else //No error handling
                {
                    oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SEND_SYSTEM_WAKE_UP__NO_CORRECT_RESPONSE);
                }
            }
            catch (System.Exception e)
            {
                ShowAndLogDebugMessageStatic("SendSystemWakeUp()", EDebugLevel.CRITICAL, oSerial, e);

                return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SEND_SYSTEM_WAKE_UP__R_SERIALIO_NOK, e);
            }

            return oError;
        }

        /// <summary>
        /// Accepts only RESTART_ALL_MCDS, builds a four-byte frame from SYSTEMRESTARTBROADCAST plus
        /// checksum and expects the two-byte acknowledgement; FindControlbox and eStandard fall to
        /// the default branch and return the PARAM error without I/O.
        /// </summary>
        public static SCommunicationError SendRestartBroadcast(IPortWrapper oSerial, EUSB2LogicDriveBroadcastRestartCMD enRestartBroadcast)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.CS_OK); //No error yet
            Byte[] CMDBytes;
            Int32 iRetLenght = POSITIVE_RESPONSE_ON_COMMAND.Length;
            byte[] ReceiveBufferBytes = new byte[iRetLenght];

            switch (enRestartBroadcast)
            {
                case EUSB2LogicDriveBroadcastRestartCMD.RESTART_ALL_MCDS:
                    CMDBytes = SYSTEMRESTARTBROADCAST;
                    break;

                default:
                    return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SEND_RESTART_BROADCAST__PARAM_RESTARTBROADCAST);                    
            }

            //Calculating Checksum and append for targeted transmission
            Array.Resize(ref CMDBytes, 4);

            // The resize above copies the static header into a new array, so writing the checksum
            // at index 3 leaves SYSTEMRESTARTBROADCAST unchanged.
            Byte Checksum = ControlBoxXCP.CalculateCheckSum(CMDBytes, CMDBytes.Length - 1);
            CMDBytes[3] = Checksum;

            try
            {
                oSerial.DiscardInBuffer();
                oSerial.DiscardOutBuffer(); 
                 
                oSerial.Write(CMDBytes, 0, CMDBytes.Length);

                // Waits for the acknowledgement length; a timeout returns without reading.
                if (WaitForBytesReceived(iRetLenght, oSerial) < 0)
                {
                    return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SEND_RESTART_BROADCAST__TIMEOUT);  
                }

                // Exactly two bytes must be read, as in SendSystemWakeUp.
                if (oSerial.Read(out ReceiveBufferBytes, 0, iRetLenght) == iRetLenght)
                {
                    if ((ReceiveBufferBytes[0] == POSITIVE_RESPONSE_ON_COMMAND[0]) &
                        (ReceiveBufferBytes[1] == POSITIVE_RESPONSE_ON_COMMAND[1]))
                    {
                        oError = new SCommunicationError(ECommunicationError.CS_OK);
                    }
                    else //No error handling
                    {
                        oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SEND_RESTART_BROADCAST__NO_CORRECT_RESPONSE);
                    }
                }
                else //No error handling
                {
                    oError = new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SEND_RESTART_BROADCAST__NO_CORRECT_RESPONSE);
                }
            }
            catch (System.Exception e)
            {
                ShowAndLogDebugMessageStatic("SendRestartBroadcast()", EDebugLevel.CRITICAL, oSerial, e);

                return new SCommunicationError(ECommunicationError.R_USB2LOGCIDRIVE_WRAPPER__SEND_RESTART_BROADCAST__R_SERIALIO_NOK, e);
            }

            return oError;
        }

        /// <summary>
        /// Polls BytesToRead every RECEIVE_THREAD_SLEEP_TIME_STATIC ms until at least
        /// iBytesToReceive bytes are queued and returns the elapsed milliseconds, or -1 once
        /// TIMEOUT_READ ms have passed. It only waits and never reads, so callers still read and
        /// check the bytes. If enough bytes are already queued, or the count is zero or negative,
        /// it returns close to 0 without sleeping.
        /// </summary>
        internal static Int64 WaitForBytesReceived(Int32 iBytesToReceive, IPortWrapper oSerial)
        {
            Int64 iStartTicks = System.DateTime.Now.Ticks;

            while (oSerial.BytesToRead < iBytesToReceive)
            {
                System.Threading.Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME_STATIC);

                // DateTime ticks are 100 ns, so dividing by 10000 gives milliseconds; for example
                // 1,000,000 elapsed ticks is 100 ms, which reaches TIMEOUT_READ and ends the wait.
                if (((System.DateTime.Now.Ticks - iStartTicks) / 10000 >= TIMEOUT_READ))
                {
                    return -1;
                }
            }

            // Callers in this class only test for a negative value; the elapsed time is returned
            // for information.
            return (System.DateTime.Now.Ticks - iStartTicks) / 10000;
        }
    }
}
