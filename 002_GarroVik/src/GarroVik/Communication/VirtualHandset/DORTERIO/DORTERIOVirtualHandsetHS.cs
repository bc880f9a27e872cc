/*
 * Emulates a handset on a serial line to a control box. It opens and configures the port, writes
 * wake-up bursts and commands, and turns the frames the box sends back into a HandsetDisplay that
 * is handed to OnUpdateDisplay subscribers. Incoming bytes arrive through the port's DataReceived
 * handler. The handler joins them with leftover bytes from the previous event, cuts them into
 * checksummed frames via ProcessReceivedData and applies each frame to the shared oDisplayBuffer
 * in CalculateHandsetDisplay. The handler also sets bControlBoxAwake, which WakeupControlUnit
 * polls from the calling thread. Sending and receiving work only after Connect has configured and
 * opened the port, and the SerialPortWrapper instance is the lock that keeps burst writes and
 * receive processing apart.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using GarroVik.Communication.Base.DataTypes;
using System.Globalization;
using GarroVik.Communication.Base.DataTypes.Debug;
using System.Management;
using System.IO.Ports;
using GarroVik.Communication.Wrapper.UART;
using GarroVik.Communication.Wrapper.Interfaces;
using JetBrains.Annotations;

namespace GarroVik.Communication.VirtualHandset.DORTERIO
{
    #region Variables&Properties

    /// <summary>
    /// Display state in oDisplayBuffer is updated on the thread that raises the port's DataReceived
    /// event, while the wake-up and send methods run on the caller's thread; bControlBoxAwake links
    /// the two sides.
    /// </summary>
    public class DORTERIOVirtualHandsetHS : DORTERIOVirtualHandset
    {
        /// <summary>
        /// Tag passed lazily to the shared logger so every message from this class is attributed to
        /// the same source name.
        /// </summary>
        private static string C_DEBUG_NAME = "VIRTUALHS_DORTERIO";

        /// <summary>
        /// Instance-side shortcut for messages that belong to no port. The compiler fills the
        /// caller-info parameters at the call site and they are forwarded unchanged, so the log
        /// names the real caller rather than this helper.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel,
            Exception e = null,
            [System.Runtime.CompilerServices.CallerFilePath] string filePath = "", [System.Runtime.CompilerServices.CallerMemberName] string memberName = "", [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Wraps the already built string in a Lazy so that every path ends in the Lazy overload
        /// below; here only the delegate is deferred, because the string itself already exists.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, [CanBeNull] IPortIdentifier port,
            Exception e = null, [System.Runtime.CompilerServices.CallerFilePath] string filePath = "", [System.Runtime.CompilerServices.CallerMemberName] string memberName = "", [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1)
        {
            // only evaluate strings when debug output is configured accordingly, as this routine is called in the *Received*-Routine that would be called anyway.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Final hop to Communication.ShowAndLogDebugMessage. The debug name and the thread id are
        /// also passed as Lazy values, so they are computed only if the logger reads them.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, [CanBeNull] IPortIdentifier port,
            Exception e = null, [System.Runtime.CompilerServices.CallerFilePath] string filePath = "", [System.Runtime.CompilerServices.CallerMemberName] string memberName = "", [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1)
        {
            // only evaluate strings when debug output is configured accordingly, as this routine is called in the *Received*-Routine that would be called anyway.
            Communication.ShowAndLogDebugMessage(new (()=>C_DEBUG_NAME), new (Communication.GetThreadID),
                s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }
      
        /// <summary>
        /// Logs a message with a byte dump appended. The formatting sits inside the Lazy, so the
        /// hex string is built only when the logger evaluates it. For example, data {0x91, 0x03}
        /// gives 'text : 91-03', and null or zero-length data gives 'text : null|empty'.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data,
            [System.Runtime.CompilerServices.CallerFilePath] string filePath = "", [System.Runtime.CompilerServices.CallerMemberName] string memberName = "", [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1)
        {
            // only evaluate strings when debug output is configured accordingly, as this routine is called in the *Received*-Routine that would be called anyway.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s+ " : " + (data?.Length > 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, null, null,
                filePath, memberName, callingLineNum);
        }
      


      /// <summary>
      /// Milliseconds; copied into SerialPort.ReadTimeout by InitSerialInterface through
      /// TimeoutRead.
      /// </summary>
      private const int TIMEOUT_READ = 20;
      /// <summary>
      /// Milliseconds; copied into SerialPort.WriteTimeout by InitSerialInterface through
      /// TimeoutWrite.
      /// </summary>
      private const int TIMEOUT_WRITE = 100;
      /// <summary>
      /// Delay in ms after each SendHandsetCommand write, which keeps consecutive commands at least
      /// this far apart.
      /// </summary>
      private const int PAUSE_AFTER_SENT_COMMAND = 50;
      private const int WAKEUP_TIMEOUT = 2000;
      /// <summary>
      /// Smallest whole frame: a header whose low nibble is 4, plus the trailing checksum byte, so
      /// 4 + 1 = 5. OnDataReceived holds back buffers shorter than this, and ProcessReceivedData
      /// rejects them.
      /// </summary>
      private const int MIN_RECEIVED_DORTERIO_CMD_LENGTH = 5;
      /// <summary>
      /// Largest frame: header length nibble 6 plus the checksum byte.
      /// </summary>
      private const int MAX_RECEIVED_DORTERIO_CMD_LENGTH = 7;
      /// <summary>
      /// Expected value of the upper nibble of a frame header byte; header 0x94 has company code 9
      /// and length nibble 4.
      /// </summary>
      private const int DORTERIO_COMPANY_CODE = 9;
      /// <summary>
      /// Target burst length in milliseconds; SendWakeUpBurst turns it into a repeat count for its
      /// command pattern based on the baud rate.
      /// </summary>
      private const int BURST_DURATION = 52;

      /// <summary>
      /// The port that this class actually opens, configures, writes and reads.
      /// </summary>
      internal System.IO.Ports.SerialPort SerialPort;
      /// <summary>
      /// Within this class this object serves only as the lock shared by SendWakeUpBurst and
      /// OnDataReceived.
      /// </summary>
      internal SerialPortWrapper SerialPortWrapper;

      /// <summary>
      /// The receive handler sets this when a frame shows display updates enabled or non-sleeping
      /// text, and clears it on sleep or an all-zero base control byte. WakeupControlUnit clears it
      /// and then polls it.
      /// </summary>
      private bool bControlBoxAwake;

      /// <summary>
      /// 16-entry table indexed by a 4-bit value, read by CalculateCRC8Checksum, which processes
      /// each byte as two nibbles.
      /// </summary>
      private byte[] LookupTableCRC8 = new byte[]
      {
        0,  // 0x00
        0x8D,
        0x97,
        0x1A,
        0xA3,
        0x2E,
        0x34,
        0xB9,
        0xCB,
        0x46,
        0x5C,
        0xD1,
        0x68,
        0xE5,
        0xFF,
        0x72,  // 0x0f

      };


        /// <summary>
        /// Digit count used by CalculateDisplayedHeight: 4 selects the four-digit clamp, and any
        /// other value is treated as three digits.
        /// </summary>
        public override int DisplayDigits
            {
                get { return enDisplayDigits; }
                set { enDisplayDigits = value; }
            }

            /// <summary>
            /// Always true for this handset, since it talks over a serial port.
            /// </summary>
            public override bool ProtocolSerial
            {
                get { return true; }
            }
        /// <summary>
        /// These values are copied into the port settings in InitSerialInterface, so a change takes
        /// effect only on the next Connect.
        /// </summary>
        private int TimeoutRead = TIMEOUT_READ;
        private int TimeoutWrite = TIMEOUT_WRITE;
        /// <summary>
        /// Last state published by OnDataReceived, overwritten with a copy of oDisplayBuffer after
        /// each batch of frames is decoded.
        /// </summary>
        private HandsetDisplay Display = new HandsetDisplay(true);
        private int enDisplayDigits = 3;

        public delegate void OnUpdateDisplayDelegate(HandsetDisplay HandsetDisplay);

        /// <summary>
        /// Raised from OnDataReceived on the port's event thread, while the receive lock is held,
        /// with a copy of the decoded display.
        /// </summary>
        public event OnUpdateDisplayDelegate OnUpdateDisplay;

        
        /// <summary>
        /// Running display state that frames update piece by piece across receive events; height,
        /// segment, symbol and base-control frames each change only their own fields. Connect and
        /// Disconnect replace it with default(HandsetDisplay), whose strings are null, not empty.
        /// </summary>
        private HandsetDisplay oDisplayBuffer;

        #endregion

        #region Constructors&Destructors

        /// <summary>
        /// Creates a private port and a wrapper around it; Connect later sets the port name and the
        /// settings.
        /// </summary>
        public DORTERIOVirtualHandsetHS()
        {
            SerialPort = new System.IO.Ports.SerialPort();

            SerialPortWrapper = new SerialPortWrapper(SerialPort);
        }

        /// <summary>
        /// Stores the supplied wrapper as is, but still creates a fresh SerialPort for the
        /// SerialPort field. Every read and write in this class goes through that field, so here
        /// the wrapper serves only as the lock object.
        /// </summary>
        public DORTERIOVirtualHandsetHS(SerialPortWrapper oSerialPort)
        {

            SerialPort = new System.IO.Ports.SerialPort();

            SerialPortWrapper = oSerialPort;
        }

        ~DORTERIOVirtualHandsetHS()
        {


        }

        #endregion

        #region PublicMethods

        /// <summary>
        /// Snapshot of what the handset shows. DisplayText is RawDisplayText with a '.' inserted
        /// after each character whose decimal-point flag is set. The DecimalPointN fields are
        /// numbered by digit position counted from the right, so DecimalPoint1 belongs to the last
        /// character.
        /// </summary>
        public struct HandsetDisplay
        {
            public string DisplayText;
            public bool IsBlinking;
            public bool IsBacklightOn;
            public EHandsetSymbols HandsetSymbols;


            internal string RawDisplayText;
            internal bool DecimalPoint1;
            internal bool DecimalPoint10;
            internal bool DecimalPoint100;
            internal bool DecimalPoint1000;


            /// <summary>
            /// Value of the last height frame, a 16-bit big-endian number taken from bytes 2 and 3.
            /// </summary>
            internal int Height;

            /// <summary>
            /// Mirrors bit 0 of the base control byte.
            /// </summary>
            internal bool DisplayUpdateEnabled;
            /// <summary>
            /// Mirrors bit 2 of the base control byte; when it is set, CalculateHandsetDisplay
            /// blanks the text, symbols and decimal points.
            /// </summary>
            internal bool IsSleeping;

            /// <summary>
            /// The parameter is ignored. Unlike default(HandsetDisplay), this constructor leaves
            /// both strings empty instead of null.
            /// </summary>
            public HandsetDisplay(bool bInit)
            {
                DisplayText = "";
                IsBlinking = false;
                IsBacklightOn = false;

                HandsetSymbols = EHandsetSymbols.None;

                RawDisplayText = "";
                DecimalPoint1 = false;
                DecimalPoint10 = false;
                DecimalPoint100 = false;
                DecimalPoint1000 = false;

                Height = 0;

                DisplayUpdateEnabled = false;
                IsSleeping = false;
            }
        }

        /// <summary>
        /// Each member is a distinct power of two, so members combine with | and are removed with
        /// &amp; ~. CalculateHandsetDisplay relies on Pin being the largest value when it builds
        /// the all-on mask.
        /// </summary>
        public enum EHandsetSymbols
        {
            None = 0,
            SafeZone = 1,
            Preset = 2,
            Preset1 = 4,
            Preset2 = 8,
            Preset3 = 16,
            Preset4 = 32,
            Preset5 = 64,
            Preset6 = 128,
            DecimalPoint = 256,
            Inch = 512,
            Centimeters = 1024,
            Max = 2048,
            Min = 4096,
            DownArrow = 8192,
            Service = 16384,
            Ergotrainer = 32768,
            LockSymbol = 65536,
            Container = 131072,
            Reset = 262144,
            FlexMemory = 524288,
            AutoMove = 1048576,
            Info = 2097152,
            Pin = 4194304,
        };

        /// <summary>
        /// Connects to the virtual handset control box on the given serial port
        /// </summary>
        /// <param name="ComPort"></param>
        /// <returns></returns>
        public override SCommunicationError Connect(string ComPort)
        {
            ShowAndLogDebugMessage("Connect()", EDebugLevel.INFORMATION);

            try
            {
                // Connect on an open port is refused without touching settings or handlers, so
                // this path never attaches the DataReceived handler twice.
                if (SerialPort.IsOpen)
                {
                    return new SCommunicationError(ECommunicationError.ALREADY_CONNECTED);
                }

                SerialPort.PortName = ComPort;
                // Starts from an empty buffer so that state from an earlier session cannot leak
                // into the first decoded display; the default struct leaves its strings null.
                oDisplayBuffer = new HandsetDisplay();

                // Settings are applied while the port is still closed, and Connect stops here if
                // InitSerialInterface reports an error.
                SCommunicationError eRet = InitSerialInterface();

                if (eRet.IsError)
                {
                    return eRet;
                }

                // The handler is attached before Open, so bytes that arrive right after opening
                // already raise it.
                SerialPort.DataReceived += this.OnDataReceived;
                SerialPort.Open();
            }
            catch (Exception e)
            {
                // Any exception from the steps above comes back as an EXCEPTION error instead of
                // being thrown.
                return new SCommunicationError(ECommunicationError.EXCEPTION, e);
            }

            return new SCommunicationError(ECommunicationError.OK);
        }

        public override SCommunicationError Disconnect()
        {
            ShowAndLogDebugMessage("Disconnect()", EDebugLevel.INFORMATION);

            try
            {
                // Detaching before Close stops this object from receiving further DataReceived
                // calls.
                SerialPort.DataReceived -= this.OnDataReceived;
                SerialPort.Close();

                // Clears the decoded display state for the next session.
                oDisplayBuffer = new HandsetDisplay();

            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.EXCEPTION, e);
            }

            return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>
        /// Becomes true the first time OnDataReceived extracts at least one checksummed frame.
        /// </summary>
        private bool ValidDORTERIOCommandsReceived { get; set; }

        /// <summary>
        /// Sends a wake up burst, then requests display updates until the virtual handset
        /// receives a DORTERIO command feedback (3 sec timeout).
        /// </summary>
        /// <returns></returns>
        public SCommunicationError WakeupControlUnit(bool bSendBurst = false)
        {
            // Cleared before the burst, so that only a frame handled after this point can end the
            // wait early.
            bControlBoxAwake = false;
            SendWakeUpBurst();

            // Each pass sleeps 200 ms, so at most 15 display-update requests are sent before the
            // 3000 ms window closes.
            DateTime Starttime = DateTime.Now;

            while ((DateTime.Now - Starttime).TotalMilliseconds < 3000)
            {
                // The receive handler writes bControlBoxAwake on the port's event thread, so this
                // check picks up the reply to an earlier request.
                if (bControlBoxAwake)
                {
                    return new SCommunicationError(ECommunicationError.OK);
                }
                else
                {
                    SendForceDisplayUpdate();
                    Thread.Sleep(200);
                }
            }

            // No qualifying frame arrived within the window.
            return new SCommunicationError(ECommunicationError.DEVICE_NOT_READY);
        }

        /// <summary>
        /// Returns the alive status of the control box.
        /// </summary>
        /// <returns></returns>
        public bool IsAlive()
        {
            // Reports only whether SendForceDisplayUpdate returned an error; it neither waits for
            // a reply nor reads bControlBoxAwake.
            return !SendForceDisplayUpdate().IsError;
        }

        /// <summary>
        /// Sends a dummy command to keep the control box awake.
        /// </summary>
        /// <returns></returns>
        public SCommunicationError KeepControlBoxAwake()
        {
            // Reuses SendStopMovement as the keep-alive message and passes its result through
            // unchanged.
            return SendStopMovement();
        }

        #endregion

        #region PrivateMethods

        private SCommunicationError InitSerialInterface()
        {

            try
            {
                // When the port is already open, stale bytes in both directions are dropped before
                // reconfiguring; from Connect the port is always closed at this point.
                if (SerialPort.IsOpen)
                {
                    SerialPort.DiscardOutBuffer();
                    SerialPort.DiscardInBuffer();

                }

                // 115200 baud, 8 data bits, even parity, one stop bit, DTR low; the read and write
                // timeouts come from TimeoutRead and TimeoutWrite, in ms.
                SerialPort.DtrEnable = false;
                SerialPort.BaudRate = 115200;
                SerialPort.Parity = System.IO.Ports.Parity.Even;
                SerialPort.DataBits = 8;
                SerialPort.StopBits = System.IO.Ports.StopBits.One;
                SerialPort.ReadTimeout = TimeoutRead;
                SerialPort.WriteTimeout = TimeoutWrite;

            }
            catch (Exception e)
            {
                // Logged as CRITICAL and returned as EXCEPTION; Connect stops on this result
                // before attaching the handler or opening the port.
                ShowAndLogDebugMessage("InitSerialInterface()", EDebugLevel.CRITICAL, e);
                return new SCommunicationError(ECommunicationError.EXCEPTION, e);
            }

            return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>
        /// Writes the whole frame in one call, then blocks the caller for PAUSE_AFTER_SENT_COMMAND
        /// ms. A write that exceeds the write timeout, or any other exception (a null array
        /// included), comes back as an EXCEPTION error.
        /// </summary>
        public override SCommunicationError SendHandsetCommand(byte[] aDataToSend)
        {
            try
            {
                SerialPort.Write(aDataToSend, 0, aDataToSend.Length);
                System.Threading.Thread.Sleep(PAUSE_AFTER_SENT_COMMAND);
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.EXCEPTION, e);
            }

            return new SCommunicationError(ECommunicationError.OK);
        }
      
        private SCommunicationError SendWakeUpBurst()
        {
            // The repeat count follows the current baud rate, so the burst lasts about
            // BURST_DURATION ms at any speed.
            int baudrate = SerialPort.BaudRate;
            int burstDuration = BURST_DURATION;
            byte[] cmd = { 0x92, 0x03, 0x91, 0x93, 0x04, 0x00, 0x97 };
            int cmdLen = cmd.Length;

            byte[] aBurst = Array.Empty<byte>();
            try
            {
                // Holding the wrapper lock keeps OnDataReceived waiting until the whole burst has
                // been written.
                lock (SerialPortWrapper)
                {
                    // Bits per ms times the duration gives the number of bit times. Dividing by 10
                    // assumes ten bit times per byte, and dividing by the pattern length gives the
                    // repeats. At 115200 baud: 115.2 * 52 / 10 / 7 = 85.58, rounded up to 86
                    // repeats, which is 602 bytes.
                    int cmdCount = (int)Math.Round(Math.Ceiling(Math.Abs(baudrate / 1000.0 * burstDuration / 10.0 / cmdLen)));

                    // A baud rate of zero gives zero repeats, and then nothing is written.
                    if (cmdCount > 0)
                    {
                        byte[] bb = new byte[(cmdCount) * cmdLen];
                        for (int i = 0; i < cmdCount; i++)
                        {
                            Array.Copy(cmd, 0, bb, i * cmdLen, cmdLen);
                        }

                        aBurst = bb;

                        SerialPort.Write(aBurst, 0, aBurst.Length);
                    }
                }
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.EXCEPTION, e);
            }

            return new SCommunicationError(ECommunicationError.OK);
        }

        #region Receive

        private SCommunicationError ProcessReceivedData(byte[] aData, out List<byte[]> ReceivedCommands)
        {
            ReceivedCommands = new List<byte[]>();

            // A buffer shorter than one minimal frame yields INVALID_RESPONSE with an empty list;
            // OnDataReceived ignores the code and checks only the list count.
            if (aData.Length < MIN_RECEIVED_DORTERIO_CMD_LENGTH)
            {
                return new SCommunicationError(ECommunicationError.INVALID_RESPONSE);
            }

            // Scans byte by byte for a header: the upper nibble must equal DORTERIO_COMPANY_CODE,
            // and the lower nibble (4 to 6) is the offset of the checksum byte. For example,
            // header 0x94 at i means bytes i..i+3 are XOR-ed and compared with byte i+4, and the
            // copied frame is 5 bytes long.
            for (int i = 0; i < aData.Length; i++)
            {
                byte CompanyCode = (byte)(aData[i] >> 4);
                byte Length = (byte)(aData[i] & 0x0F);

                if (CompanyCode == DORTERIO_COMPANY_CODE)
                {
                    if ((Length >= 4) && (Length <= 6))
                    {
                        // Length includes a stuffing byte (0x80) if present, so check if it's there
                        if (aData.Length - 1 >= i + 1 && aData[i + 1] == 0x80)
                        {
                            // With a 0x80 byte right after the header, the checksum is taken one
                            // byte earlier, so the frame shrinks by one byte.
                            Length--;
                        }

                        // A frame whose checksum byte lies beyond the buffer is skipped here;
                        // OnDataReceived holds such tails back for the next event.
                        if (i + Length < aData.Length)
                        {
                            byte crc = aData[i + Length];

                            byte crc_calc = 0;

                            // The check is a plain XOR over header and payload, starting from 0.
                            for (int ii = i; ii < i + Length; ii++)
                            {
                                crc_calc = (byte)(crc_calc ^ aData[ii]);
                            }

                            // On a mismatch the loop just advances one byte and tries the next
                            // position as a header, which lets it resynchronise after stray bytes.
                            if (crc_calc == crc)
                            {
                                byte[] aCommand = new byte[Length + 1];
                                Array.Copy(aData, i, aCommand, 0, Length + 1);

                                ReceivedCommands.Add(aCommand);
                                // Together with the loop's own i++, this moves past the checksum
                                // byte to the next candidate header.
                                i += Length;
                            }
                        }
                    }
                }
            }
          
            // The number of extracted frames is returned alongside OK.
            return new SCommunicationError(ECommunicationError.OK, ReceivedCommands.Count);
        }

        /// <summary>
        /// Parses the received commands and fills the HandsetDisplay structure.
        /// </summary>
        /// <param name="ReceivedCommands"></param>
        /// <param name="Display"></param>
        /// <returns></returns>
        private SCommunicationError CalculateHandsetDisplay(List<byte[]> ReceivedCommands, out HandsetDisplay Display)
        {


            // Frames are applied in arrival order, and each updates only the oDisplayBuffer fields
            // its command covers, so a later frame in the same batch overrides an earlier one.
            for (int i = 0; i < ReceivedCommands.Count; i++)
            {
                byte[] aReceived = ReceivedCommands[i];

                // Length nibble from the header; for the segment command it tells whether 3 or 4
                // digit bytes follow.
                byte Length = (byte)(aReceived[0] & 0x0F);

                // Byte 1 is the command code, and the bytes from index 2 on are its payload.
                byte Command = aReceived[1];

                switch (Command)
                {
                    // Codes 0x13 and 0x14 are accepted but change nothing.
                    case 0x13:
                    case 0x14:
                        break;

                    case 0x01:  // Control_ID
                        ShowAndLogDebugMessage("CalculateHandsetDisplay(): CMD Control_ID", EDebugLevel.INFORMATION);
                        break;

                    case 0x10:  // Height
                        // Height is big-endian in bytes 2 and 3; for example, 0x03 and 0x52 give 3
                        // * 256 + 82 = 850, which becomes raw text '850'.
                        ShowAndLogDebugMessage("CalculateHandsetDisplay(): CMD height = " + ((aReceived[2] << 8) + (aReceived[3])).ToString(), EDebugLevel.INFORMATION);

                        oDisplayBuffer.Height = (aReceived[2] << 8) + (aReceived[3]);
                        oDisplayBuffer.RawDisplayText = CalculateDisplayedHeight(oDisplayBuffer.Height);
                        break;

                    case 0x11:  // Show_Segment_7_x
                        // Header length 5 means three segment bytes at indexes 2 to 4, and length
                        // 6 means four bytes at indexes 2 to 5. Bit 7 of each segment byte is that
                        // digit's decimal point.
                        if (Length == 5) // 3-digits
                        {
                            ShowAndLogDebugMessage("CalculateHandsetDisplay(): CMD show seg 3-dig", EDebugLevel.INFORMATION);

                            string PlainDisplayText = DecodeDigit(aReceived[2]) + DecodeDigit(aReceived[3]) + DecodeDigit(aReceived[4]);
                            oDisplayBuffer.RawDisplayText = PostProcessHandsetDisplay(PlainDisplayText);
                            oDisplayBuffer.DecimalPoint100 = (aReceived[2] & 0x80) != 0;
                            oDisplayBuffer.DecimalPoint10 = (aReceived[3] & 0x80) != 0;
                            oDisplayBuffer.DecimalPoint1 = (aReceived[4] & 0x80) != 0;
                            oDisplayBuffer.DecimalPoint1000 = false;

                            // A decimal point after the last of three digits is logged as an error
                            // but still kept in the buffer.
                            if (oDisplayBuffer.DecimalPoint1)
                            {
                                ShowAndLogDebugMessage("CalculateHandsetDisplay(): CMD show seg 3-dig -> FAIL", EDebugLevel.ERROR);
                            }
                        }
                        else if (Length == 6) // 4-digits
                        {
                            ShowAndLogDebugMessage("CalculateHandsetDisplay(): CMD show seg 4-dig", EDebugLevel.INFORMATION);

                            string PlainDisplayText = DecodeDigit(aReceived[2]) + DecodeDigit(aReceived[3]) + DecodeDigit(aReceived[4]) + DecodeDigit(aReceived[5]);
                            oDisplayBuffer.RawDisplayText = PostProcessHandsetDisplay(PlainDisplayText);

                            oDisplayBuffer.DecimalPoint1000 = (aReceived[2] & 0x80) != 0;
                            oDisplayBuffer.DecimalPoint100 = (aReceived[3] & 0x80) != 0;
                            oDisplayBuffer.DecimalPoint10 = (aReceived[4] & 0x80) != 0;
                            oDisplayBuffer.DecimalPoint1 = (aReceived[5] & 0x80) != 0;
                        }

                        break;

                    case 0x12:  // Show_Symbols
                        // Byte 2 selects a symbol group, and bytes 3 and 4 carry one bit per
                        // symbol. Each symbol listed in the group is set or cleared to match its
                        // bit, and symbols outside the group stay unchanged.
                        switch (aReceived[2])
                        {
                            case 0x00:
                                // The pair 0,0 turns all symbols and decimal points off, and 1,0
                                // turns everything on; any other pair in this group changes
                                // nothing.
                                if ((aReceived[3] == 0) & (aReceived[4] == 0))
                                {
                                    ShowAndLogDebugMessage("CalculateHandsetDisplay(): CMD show sym - ALL OFF", EDebugLevel.INFORMATION);

                                    oDisplayBuffer.HandsetSymbols = EHandsetSymbols.None;
                                    oDisplayBuffer.DecimalPoint1 = false;
                                    oDisplayBuffer.DecimalPoint10 = false;
                                    oDisplayBuffer.DecimalPoint100 = false;
                                    oDisplayBuffer.DecimalPoint1000 = false;


                                }
                                else if ((aReceived[3] == 1) & (aReceived[4] == 0))
                                {
                                    ShowAndLogDebugMessage("CalculateHandsetDisplay(): CMD show sym - ALL ON", EDebugLevel.INFORMATION);

                                    // Builds a mask of every flag. The largest value, Pin =
                                    // 4194304 (bit 22), shifted left once is 8388608; minus 1
                                    // gives 0x7FFFFF, with bits 0 to 22 set, which covers every
                                    // member.
                                    int[] eHandsetSymbols = ((int[])Enum.GetValues(typeof(EHandsetSymbols)));
                                    Array.Sort(eHandsetSymbols);

                                    int iSymbols = eHandsetSymbols[eHandsetSymbols.Length - 1];

                                    iSymbols = (iSymbols << 1) - 1;

                                    oDisplayBuffer.HandsetSymbols = (EHandsetSymbols)iSymbols;
                                    oDisplayBuffer.DecimalPoint1 = true;
                                    oDisplayBuffer.DecimalPoint10 = true;
                                    oDisplayBuffer.DecimalPoint100 = true;
                                    oDisplayBuffer.DecimalPoint1000 = true;
                                }
                                break;

                            case 0x01:
                                ShowAndLogDebugMessage("CalculateHandsetDisplay(): CMD show sym - HSCW part 1", EDebugLevel.INFORMATION);

                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x01) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.SafeZone : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.SafeZone;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x02) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Preset : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Preset;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x04) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Preset1 : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Preset1;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x08) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Preset2 : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Preset2;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x10) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Preset3 : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Preset3;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x20) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Preset4 : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Preset4;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x40) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Preset5 : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Preset5;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x80) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Preset6 : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Preset6;

                                oDisplayBuffer.HandsetSymbols = (aReceived[4] & 0x01) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.DecimalPoint : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.DecimalPoint;
                                oDisplayBuffer.HandsetSymbols = (aReceived[4] & 0x02) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Inch : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Inch;
                                oDisplayBuffer.HandsetSymbols = (aReceived[4] & 0x04) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Centimeters : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Centimeters;
                                oDisplayBuffer.HandsetSymbols = (aReceived[4] & 0x08) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Max : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Max;
                                oDisplayBuffer.HandsetSymbols = (aReceived[4] & 0x10) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Min : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Min;

                                // The DecimalPoint symbol bit is mirrored into DecimalPoint10, the
                                // point after the second-to-last character.
                                oDisplayBuffer.DecimalPoint10 = ((oDisplayBuffer.HandsetSymbols & EHandsetSymbols.DecimalPoint) != 0);
                                break;

                            case 0x02:
                                ShowAndLogDebugMessage("CalculateHandsetDisplay(): CMD show sym - HSCW part 2", EDebugLevel.INFORMATION);

                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x01) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Reset : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Reset;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x02) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.DownArrow : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.DownArrow;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x04) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Service : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Service;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x08) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Container : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Container;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x10) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.FlexMemory : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.FlexMemory;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x20) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Ergotrainer : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Ergotrainer;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x40) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Info : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Info;

                                oDisplayBuffer.HandsetSymbols = (aReceived[4] & 0x01) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.LockSymbol : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.LockSymbol;
                                oDisplayBuffer.HandsetSymbols = (aReceived[4] & 0x02) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Pin : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Pin;
                                break;

                            case 0x03:
                                ShowAndLogDebugMessage("CalculateHandsetDisplay(): CMD show sym - DORTERIO part 1", EDebugLevel.INFORMATION);

                                // Groups 0x02 and 0x03 place shared symbols on different bits;
                                // Container, for example, is bit 3 of byte 3 in group 0x02 but bit
                                // 0 in group 0x03.
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x01) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Container : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Container;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x02) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Reset : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Reset;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x04) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.FlexMemory : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.FlexMemory;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x08) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.AutoMove : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.AutoMove;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x10) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Info : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Info;
                                oDisplayBuffer.HandsetSymbols = (aReceived[3] & 0x20) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.Pin : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.Pin;

                                oDisplayBuffer.HandsetSymbols = (aReceived[4] & 0x01) != 0 ? oDisplayBuffer.HandsetSymbols | EHandsetSymbols.DecimalPoint : oDisplayBuffer.HandsetSymbols & ~EHandsetSymbols.DecimalPoint;

                                oDisplayBuffer.DecimalPoint10 = ((oDisplayBuffer.HandsetSymbols & EHandsetSymbols.DecimalPoint) != 0);
                                break;

                            case 0x04:
                                // Group 0x04 is only logged and changes no symbols.
                                ShowAndLogDebugMessage("CalculateHandsetDisplay(): CMD show sym - DORTERIO part 2", EDebugLevel.INFORMATION);
                                break;

                        }
                        break;

                    case 0x15:
                        ShowAndLogDebugMessage("CalculateHandsetDisplay(): CMD base ctrl", EDebugLevel.INFORMATION);

                        // Byte 3 carries the base control bits: bit 0 display update enabled, bit
                        // 1 backlight, bit 2 sleeping.
                        byte BaseControl = aReceived[3];

                        oDisplayBuffer.DisplayUpdateEnabled = ((BaseControl & 0x01) != 0);
                        // Update-enabled marks the box awake, but the sleep bit, read afterwards,
                        // can still reverse this within the same frame.
                        if (oDisplayBuffer.DisplayUpdateEnabled)
                        {
                            oDisplayBuffer.IsSleeping = false;
                            bControlBoxAwake = true;
                        }
                        oDisplayBuffer.IsBacklightOn = ((BaseControl & 0x02) != 0);
                        oDisplayBuffer.IsSleeping = ((BaseControl & 0x04) != 0);
                        // A zero control byte or a set sleep bit blanks the text, symbols, decimal
                        // points and blinking, and marks the box not awake. For example, 0x05
                        // first sets update enabled and then, because bit 2 is set, ends asleep
                        // and blank.
                        if ((BaseControl == 0) | oDisplayBuffer.IsSleeping)
                        {
                            oDisplayBuffer.IsBlinking = false;
                            bControlBoxAwake = false;

                            oDisplayBuffer.HandsetSymbols = EHandsetSymbols.None;
                            oDisplayBuffer.RawDisplayText = "";
                            oDisplayBuffer.DecimalPoint1 = false;
                            oDisplayBuffer.DecimalPoint10 = false;
                            oDisplayBuffer.DecimalPoint100 = false;
                            oDisplayBuffer.DecimalPoint1000 = false;
                        }

                        break;

                    default:
                      // Unknown command codes are skipped without touching the buffer.
                      continue;

                }
            }

            // RawDisplayText stays null until a height, segment or blanking frame sets it, because
            // the buffer starts as default(HandsetDisplay); until then DisplayText keeps its
            // previous value.
            if (oDisplayBuffer.RawDisplayText != null)
            {

                    // Inserts '.' after each character whose point flag is set, matching the flags
                    // from the right. For example, raw '123' with DecimalPoint10 set gives '12.3',
                    // and a 4-character text uses DecimalPoint1000 for its first character.
                    if (oDisplayBuffer.RawDisplayText.Length == 2)
                    {
                        string t = "";
                        t += oDisplayBuffer.RawDisplayText[0] + (oDisplayBuffer.DecimalPoint10 ? "." : "");
                        t += oDisplayBuffer.RawDisplayText[1] + (oDisplayBuffer.DecimalPoint1 ? "." : "");
                        oDisplayBuffer.DisplayText = t;
                    }
                    else if (oDisplayBuffer.RawDisplayText.Length == 3)
                    {
                        string t = "";
                        t += oDisplayBuffer.RawDisplayText[0] + (oDisplayBuffer.DecimalPoint100 ? "." : "");
                        t += oDisplayBuffer.RawDisplayText[1] + (oDisplayBuffer.DecimalPoint10 ? "." : "");
                        t += oDisplayBuffer.RawDisplayText[2] + (oDisplayBuffer.DecimalPoint1 ? "." : "");
                        oDisplayBuffer.DisplayText = t;
                    }
                    else if (oDisplayBuffer.RawDisplayText.Length == 4)
                    {
                        string t = "";
                        t += oDisplayBuffer.RawDisplayText[0] + (oDisplayBuffer.DecimalPoint1000 ? "." : "");
                        t += oDisplayBuffer.RawDisplayText[1] + (oDisplayBuffer.DecimalPoint100 ? "." : "");
                        t += oDisplayBuffer.RawDisplayText[2] + (oDisplayBuffer.DecimalPoint10 ? "." : "");
                        t += oDisplayBuffer.RawDisplayText[3] + (oDisplayBuffer.DecimalPoint1 ? "." : "");
                        oDisplayBuffer.DisplayText = t;
                    }
                    else
                    {
                        // Texts of any other length, including empty, are copied without points.
                        oDisplayBuffer.DisplayText = oDisplayBuffer.RawDisplayText;
                    }


                ShowAndLogDebugMessage("CalculateHandsetDisplay(): HS: '" + oDisplayBuffer.DisplayText + "'", EDebugLevel.INFORMATION);


            }
                      

            // HandsetDisplay is a struct, so the caller receives a copy that later frames do not
            // change.
            Display = oDisplayBuffer;

            return new SCommunicationError(ECommunicationError.OK, 0);
        }
        #endregion

        #region AuxiliaryFunctions
        private byte CalculateCRC8Checksum(byte[] aData, int StartIndex, int Length)
        {
            // Starts from 0xFF and folds each byte in as two 4-bit steps. In each step the top
            // nibble of crc XOR byte indexes the table, and the entry is XOR-ed with crc shifted
            // left by 4; the byte cast drops the bits shifted out.
            byte crc = 0xff;

            // Read 4 bits from byte and calculate CRC-8
            for (int i = StartIndex; i < StartIndex + Length; i++)
            {
                byte data_word = aData[i];
                crc = (byte)(this.LookupTableCRC8[(crc ^ data_word) >> 4] ^ (crc << 4));
                // Moves the byte's low nibble into the high position so that the second step
                // processes it.
                data_word <<= 4;
                crc = (byte)(this.LookupTableCRC8[(crc ^ data_word) >> 4] ^ (crc << 4));
            }

            return crc;
        }



        #endregion

        #region SegmentDecoder

        /// <summary>
        /// Returns a human readable representation of a received 7-segment byte.
        /// </summary>
        private string DecodeDigit(byte SegmentData)
        {
            // Bit 7 is the decimal point, which CalculateHandsetDisplay reads separately, and the
            // remaining 7 bits are matched against the listed segment patterns. For example, 0x86
            // masks to 0x06 and decodes as '1'.
            switch (SegmentData & 0x7F)  // mask off decimal point
            {
                case 0x00: return " ";
                case 0x40: return "-";

                case 0x3F: return "0";
                case 0x06: return "1";
                case 0x5B: return "2";
                case 0x4F: return "3";
                case 0x66: return "4";
                case 0x6D: return "5";
                case 0x7D: return "6";
                case 0x07: return "7";
                case 0x7F: return "8";
                case 0x6F: return "9";

                case 0x7C: return "b";
                case 0x74: return "h";
                case 0x54: return "n";
                case 0x5C: return "o";
                case 0x50: return "r";
                case 0x78: return "t";
                case 0x77: return "A";
                case 0x39: return "C";
                case 0x79: return "E";
                case 0x71: return "F";
                case 0x76: return "H";
                case 0x38: return "L";

                // Any pattern not listed yields '?'.
                default: return "?";
            }
        }
        #endregion

        /// <summary>
        /// Converts the handset display contents to their real representation, e.g. "5 0" -> "S 0"
        /// </summary>
        private string PostProcessHandsetDisplay(string DisplayText)
        {
            // Only the exact texts and prefixes listed here are rewritten, since a segment '5'
            // looks like 'S' and a '0' like 'O'; the first matching branch wins.
            try
            {
                // 5 0  ->  S  0  etc
                if (DisplayText == "5  -")
                {
                    DisplayText = "S  -";
                }
                else if (DisplayText == "5 -")
                {
                    DisplayText = "S -";
                }
                else if (DisplayText.StartsWith("5  0") | DisplayText.StartsWith("5  1") | DisplayText.StartsWith("5  2") | DisplayText.StartsWith("5  3") |
                DisplayText.StartsWith("5  4") | DisplayText.StartsWith("5  5") | DisplayText.StartsWith("5  6") | DisplayText.StartsWith("5  7") | DisplayText.StartsWith("5  8") |
                DisplayText.StartsWith("5  9"))
                {
                    // Four-character form: the digit at index 3 is kept, so '5  7' becomes 'S  7'.
                    DisplayText = "S  " + DisplayText.Substring(3, 1);
                }
                else if (DisplayText.StartsWith("5 0") | DisplayText.StartsWith("5 1") | DisplayText.StartsWith("5 2") | DisplayText.StartsWith("5 3") |
                   DisplayText.StartsWith("5 4") | DisplayText.StartsWith("5 5") | DisplayText.StartsWith("5 6") | DisplayText.StartsWith("5 7") | DisplayText.StartsWith("5 8") |
                   DisplayText.StartsWith("5 9"))
                {
                    // Three-character form: '5 3' becomes 'S 3'.
                    DisplayText = "S " + DisplayText.Substring(2, 1);
                }
                else if (DisplayText == "re5")
                {
                    DisplayText = "reS";
                }
                else if (DisplayText == "0FF")
                {
                    // A digit zero inside these known words is replaced by the letter O.
                    DisplayText = "OFF";
                }
                else if (DisplayText == "L0C")
                {
                    DisplayText = "LOC";
                }
                else if (DisplayText == "    ")
                {
                    // All-blank texts are matched explicitly, so they stay blank instead of being
                    // emptied by the final branch.
                    DisplayText = "    ";

                }
                else if (DisplayText == "   ")
                {
                    DisplayText = "   ";

                }
                else
                {
                    // A text with no letter, digit or '-' is treated as showing nothing and
                    // becomes empty; for example, three unknown patterns '???' become ''.
                    bool RealTextFound = false;
                    foreach (char ch in DisplayText.ToCharArray())
                    {
                        if ((('A' <= ch) & (ch <= 'Z')) | (('a' <= ch) & (ch <= 'z')) | (('0' <= ch) & (ch <= '9')) | (ch == '-'))
                        {
                            RealTextFound = true;
                            break;
                        }
                    }
                    if (RealTextFound == false)
                    {
                        DisplayText = "";
                    }
                }
            }
            catch (Exception)
            {
                // Any exception while matching turns the text into '???'.
                DisplayText = "???";
            }

            return DisplayText;
        }

        /// <summary>
        /// Converts the Height value to its displayed representation, limited to the number of display digits (3 or 4)
        /// </summary>
        private string CalculateDisplayedHeight(int Height)
        {
            string DisplayText;


            // Values are clamped to what fits the display. With 3 digits, 1234 becomes '999' and a
            // negative value '  0'. In-range values are plain invariant-culture integers without
            // padding, so 85 gives '85'.
            if (DisplayDigits == 4)
            {
                if (Height > 9999)
                {
                    DisplayText = "9999";
                }
                else if (Height < 0)
                {
                    DisplayText = "   0";
                }
                else
                {
                    DisplayText = Height.ToString("0",System.Globalization.CultureInfo.InvariantCulture);
                }
            }
            else
            {
                if (Height > 999)
                {
                    DisplayText = "999";
                }
                else if (Height < 0)
                {
                    DisplayText = "  0";
                }
                else
                {
                    DisplayText = Height.ToString("0", System.Globalization.CultureInfo.InvariantCulture);
                }
            }
            return DisplayText;
         
        }


        #region CommunicationRoutines

        /// <summary>
        /// Bytes of an incomplete frame kept from the previous DataReceived event; they are
        /// prepended to the next read and then cleared.
        /// </summary>
        byte[] _OnDataReceived_aOldData = { };

        // SerialDataReceivedEventArgs
        private void OnDataReceived(object sender, SerialDataReceivedEventArgs e)
        {
            // The whole handler runs under the wrapper lock, so it cannot overlap a wake-up burst
            // write or another call of this handler.
            lock (SerialPortWrapper)
            {
                byte[] ReceivedData;
                int iBytesToRead = 0;

                byte[] aSurplusData = Array.Empty<byte>();
                bool lengthError = false;
                int firstDORTERIOCmdIndex = -1;

                // A closed port ends the call without touching any buffer.
                if (SerialPort.IsOpen)
                {
                    iBytesToRead = SerialPort.BytesToRead;
                }
                else
                {
                    return;
                }

                if (iBytesToRead > 0)
                {
                    ReceivedData = new byte[iBytesToRead];
                    // Reads exactly the bytes reported as available at this moment.
                    SerialPort.Read(ReceivedData, 0, iBytesToRead);

                    // Leftover bytes go in front, so a frame split across two events is put back
                    // together.
                    if (_OnDataReceived_aOldData.Length != 0)
                    {
                        byte[] temp = new byte[ReceivedData.Length + _OnDataReceived_aOldData.Length];
                        Array.Copy(_OnDataReceived_aOldData, 0, temp, 0, _OnDataReceived_aOldData.Length);
                        Array.Copy(ReceivedData, 0, temp, _OnDataReceived_aOldData.Length, ReceivedData.Length);
                        _OnDataReceived_aOldData = Array.Empty<byte>();
                        ReceivedData = temp;
                    }
                    ShowAndLogDebugMessage("OnDataReceived()", EDebugLevel.RAW_DEVICE, ReceivedData);

                    // This pass only locates frames: it records the first valid one, removes a
                    // frame with a bad checksum and splits off an incomplete tail.
                    // ProcessReceivedData then extracts the frames again from whatever remains.
                    for (int i = 0; i < ReceivedData.Length; i++)
                    {
                        byte CompanyCode = (byte)(ReceivedData[i] >> 4);
                        byte Length = (byte)(ReceivedData[i] & 0x0F);

                        // With fewer than 5 bytes in total, everything is kept for the next event
                        // and nothing is decoded now.
                        if (ReceivedData.Length >= MIN_RECEIVED_DORTERIO_CMD_LENGTH)
                        {
                            if (CompanyCode == DORTERIO_COMPANY_CODE)
                            {
                                if ((Length >= 4) && (Length <= 6))
                                {
                                    if (i + 1 < ReceivedData.Length && ReceivedData[i + 1] == 0x80)
                                    {
                                        Length--;
                                    }

                                    if (i + Length < ReceivedData.Length)
                                    {
                                        byte crc = ReceivedData[i + Length];
                                        byte crc_calc = 0;

                                        for (int ii = i; ii < i + Length; ii++)
                                        {
                                            crc_calc = (byte)(crc_calc ^ ReceivedData[ii]);
                                        }

                                        if (crc_calc == crc)
                                        {
                                            // set only the first index
                                            if (firstDORTERIOCmdIndex == -1)
                                            {
                                                firstDORTERIOCmdIndex = i;
                                            }

                                            // Jumps to the checksum byte, so the loop's i++ lands
                                            // on the next header.
                                            i += Length;
                                        }
                                        else
                                        {// shift array
                                            // Removes the bad frame's Length + 1 bytes and stops
                                            // scanning; the bytes after it still reach
                                            // ProcessReceivedData, which scans them itself. For
                                            // example, 12 bytes with a bad 5-byte frame at index 2
                                            // leave 7 bytes.
                                            byte[] tempdata = new byte[ReceivedData.Length - Length - 1];
                                            Array.Copy(ReceivedData, 0, tempdata, 0, i);
                                            Array.Copy(ReceivedData, (i + Length + 1), tempdata, i, ReceivedData.Length - i - Length - 1);
                                            ReceivedData = tempdata;
                                            break;
                                        }
                                    }
                                    else
                                    {// NOT ENOUGH DATA FOR THIS COMMAND -> buffer it in the next round!
                                        // A header was found, but its checksum byte has not
                                        // arrived yet.
                                        lengthError = true;
                                    }
                                }
                            }
                        }
                        else
                        { // NOT ENOUGH DATA  FOR COMMAND -> buffer it in the next round!
                            lengthError = false;
                            aSurplusData = new byte[ReceivedData.Length];
                            Array.Copy(ReceivedData, 0, aSurplusData, 0, ReceivedData.Length);
                            ReceivedData = Array.Empty<byte>();
                            break;
                        }

                        if (lengthError)
                        {
                            // Everything from the incomplete header onward moves to aSurplusData
                            // and is cut from the current buffer; for example, 10 bytes with such
                            // a header at index 7 keep 7 bytes now and 3 for later.
                            aSurplusData = new byte[ReceivedData.Length - i];
                            Array.Copy(ReceivedData, i, aSurplusData, 0, ReceivedData.Length - i);
                            Array.Resize(ref ReceivedData, ReceivedData.Length - aSurplusData.Length);
                            break;
                        }
                    }//END for  

                    // Bytes before the first valid frame are discarded by shifting the buffer
                    // left; a first frame at index 0 needs no shift.
                    if (firstDORTERIOCmdIndex > 0)
                    {
                        ShowAndLogDebugMessage("First DORTERIO-Cmd outside of data!" + BitConverter.ToString(ReceivedData), EDebugLevel.ERROR);

                        Array.Copy(ReceivedData, firstDORTERIOCmdIndex, ReceivedData, 0, ReceivedData.Length - firstDORTERIOCmdIndex);
                        Array.Resize(ref ReceivedData, ReceivedData.Length - firstDORTERIOCmdIndex);
                    }

                    // Only a non-empty surplus is stored; the old leftover buffer was already
                    // cleared when it was prepended.
                    if (aSurplusData.Length != 0)
                    {
                        _OnDataReceived_aOldData = aSurplusData;
                    }

                    List<byte[]> ListOfReceivedFrames = new();
                    // The returned code is ignored, and the frame list alone decides what happens
                    // next.
                    ProcessReceivedData(ReceivedData, out ListOfReceivedFrames);

                    if (ListOfReceivedFrames.Count > 0)
                    {
                        // DORTERIO commands received! Virtual Handset connected.
                        ValidDORTERIOCommandsReceived = true;

                        // Writes the decoded state into the Display field.
                        SCommunicationError ErrCalc = CalculateHandsetDisplay(ListOfReceivedFrames, out Display);

                        if (!ErrCalc.IsError)
                        {
                            // Empty or missing text while not sleeping counts as awake, but in
                            // that case no update event is raised.
                            if (String.IsNullOrEmpty(Display.DisplayText) && !Display.IsSleeping)
                            {
                                bControlBoxAwake = true;
                                return;
                            }

                            // In all other cases the awake flag follows the decoded state: text
                            // present and not sleeping means awake.
                            if ((Display.DisplayText != null) && !Display.IsSleeping)
                            {
                                bControlBoxAwake = true;
                            }
                            else
                            {
                                bControlBoxAwake = false;
                            }

                            // Subscribers get a copy of the struct, and the call runs under the
                            // receive lock, so a slow subscriber holds up the processing of
                            // further data.
                            OnUpdateDisplay?.Invoke(Display);
                        }

                    }
                }
            }
        }

        #endregion
    }
    #endregion
}
