/*
 * Drives a USB serial device found through WMI, exposing its trace output, data acquisition (DAQ)
 * lists, RAM service access and a debug relay switch on top of the framing and transfer methods of
 * ChantalPortWrapper. The constructor registers ParseUart and UARTNacCheck per channel, so
 * incoming frames come back through ParseUart, which turns DAQ samples and trace text into the
 * three public events. Outgoing requests are built as small fixed-size payloads, mostly ten bytes,
 * and sent through TransferCommand when only a status is needed or TransferData when reply bytes
 * are read. Open sends a trace request and flushes the port around a series of timestamp reads;
 * Close sends a DAQ stop to channels 0 to 7. Port names are shown as USNIFF plus the COM number.
 */
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Linq;
using System.Management;
using System.Text;
using System.Threading;
using GarroVik.Communication.Base.DataTypes.Debug;

namespace GarroVik.Communication.Wrapper.LIN
{
    public class UsniffPortWrapper : ChantalPortWrapper
    {
        /// <summary>
        /// Product ID matched inside the device's Plug and Play ID.
        /// </summary>
        internal const string C_USNIFF_PID = "PID_1337";
        /// <summary>
        /// Prefix that replaces "COM" in every name this wrapper reports or accepts, so "COM7" is
        /// shown as "USNIFF7".
        /// </summary>
        public const string C_PORTNAME_PREFIX = "USNIFF";

        // Debug Functions -----------------------------------------------------------------------------

        private static string C_DEBUG_NAME = "USNIFF_PORT";

        /// <summary>
        /// Instance shortcut that supplies this port as the message source; the caller attributes
        /// are filled at the call site and passed on explicitly, so the log names the original
        /// caller rather than this helper.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null,
            [System.Runtime.CompilerServices.CallerFilePath] string filePath = "",
            [System.Runtime.CompilerServices.CallerMemberName] string memberName = "",
            [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, this, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, GarroVik.Communication.Wrapper.Interfaces.IPortIdentifier port, Exception e = null,
            [System.Runtime.CompilerServices.CallerFilePath] string filePath = "",
            [System.Runtime.CompilerServices.CallerMemberName] string memberName = "",
            [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the ready text in a Lazy so both string overloads end in the same Lazy-based
            // call.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, GarroVik.Communication.Wrapper.Interfaces.IPortIdentifier port, Exception e = null,
            [System.Runtime.CompilerServices.CallerFilePath] string filePath = "",
            [System.Runtime.CompilerServices.CallerMemberName] string memberName = "",
            [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1)
        {
            // Hands the tag, the current thread ID and the message to the shared Communication
            // logger; all three are Lazy, so their values are produced only when the logger reads
            // them.
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()),
                s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data,
            [System.Runtime.CompilerServices.CallerFilePath] string filePath = "",
            [System.Runtime.CompilerServices.CallerMemberName] string memberName = "",
            [System.Runtime.CompilerServices.CallerLineNumber] int callingLineNum = -1)
        {
            // The hex dump is built inside the Lazy, so it is only formatted when the text is
            // read; BitConverter.ToString renders {0x01, 0xAB} as "01-AB", and null or empty data
            // becomes "null|empty".
            UsniffPortWrapper.ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + (data != null && data.Length != 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, this,
                null, filePath, memberName, callingLineNum);
        }

        // ---------------------------------------------------------------------------------------------

        private enum ETraceCmd : byte
        {
            /// <summary>
            /// Sub commands for trace frames; ParseUart treats incoming sub command 1, the value of
            /// Out, as trace text, while Enable, EnableModule and SetLevel are sent by the trace
            /// methods below.
            /// </summary>
            Out = 0x01,
            Enable = 0x02,
            EnableModule = 0x03,
            SetLevel = 0x04,
        }

        /// <summary>
        /// Sub commands for DAQ frames; TxStaticList and TxDynamicList share their values 2 and 3
        /// with the sample frames ParseUart dispatches, and StaticStimulus and DynamicStimulus
        /// share 8 and 9 with sub commands UARTNacCheck treats specially.
        /// </summary>
        private enum EDAQCmd : byte
        {
            Misc = 0x01,
            TxStaticList = 0x02,
            TxDynamicList = 0x03,
            SetStaticList = 0x04,
            SetDynamicList = 0x05,
            GetStaticList = 0x06,
            GetDynamicList = 0x07,
            StaticStimulus = 0x08,
            DynamicStimulus = 0x09,
            InitList = 0x0A,
            GetFreeItems = 0x0B,
            SetTimeslice = 0x0C,
            Start = 0x0D,
            Stop = 0x0E,
            GetDAQVersion = 0x0F
        }

        /// <summary>
        /// Sub commands for service frames; only the three RAM values are used in this class, and
        /// the address is only ever sent by ServiceSetAddress, since the RAM_Read and RAM_Write
        /// payloads carry none.
        /// </summary>
        private enum EServiceCmd : byte
        {
            Mode = 0x00,
            S_Speed_Current = 0x01,
            A_Speed_K = 0x02,
            A_Q_Current_K = 0x03,
            A_D_Current_K = 0x04,
            A_Current_Limit = 0x05,
            A_Motor_Offset = 0x06,
            P_Position_Limit = 0x07,
            P_Speed = 0x08,
            P_Acceleration = 0x09,
            S_Inject_Error = 0x0A,
            RAM_Set_Address = 0x0B,
            RAM_Read = 0x0C,
            RAM_Write = 0x0D,
        }

        /// <summary>
        /// Sub command used by DebugFunction together with ECommand.Test.
        /// </summary>
        private enum ETest : byte
        {
            DEBUG_Releais = 0x01
        }

        /// <summary>
        /// Event data for a DAQ sample: the channel the frame came on, the raw payload including
        /// its trailing four-byte timestamp, and the time derived from that timestamp.
        /// </summary>
        public class UartEventArgs : EventArgs
        {
            private int iChannel;
            private byte[] aData;
            private DateTime dtReceived;

            public UartEventArgs() { }
            public UartEventArgs(int iChannel, byte[] aData)
            {
                this.iChannel = iChannel;
                this.aData = aData;
            }

            public UartEventArgs(int iChannel, byte[] aData, DateTime dtReceived)
            {
                this.iChannel = iChannel;
                this.aData = aData;
                this.dtReceived = dtReceived;
            }

            public int Channel { get { return iChannel; } set { iChannel = value; } }
            public byte[] Data { get { return aData; } set { aData = value; } }
            public DateTime Received { get { return dtReceived; } set { dtReceived = value; } }
        }

        /// <summary>
        /// Event data for one line of trace text, stamped with the local time at which ParseUart
        /// split it out, not with a device time.
        /// </summary>
        public class TraceEventArgs : EventArgs
        {
            private int iChannel;
            private string sText;
            private DateTime dtReceived;

            public TraceEventArgs() { }
            public TraceEventArgs(int iChannel, string sText)
            {
                this.iChannel = iChannel;
                this.sText = sText;
            }

            public TraceEventArgs(int iChannel, string sText, DateTime dtReceived)
            {
                this.iChannel = iChannel;
                this.sText = sText;
                this.dtReceived = dtReceived;
            }

            public int Channel { get { return iChannel; } set { iChannel = value; } }
            public string Text { get { return sText; } set { sText = value; } }
            public DateTime Received { get { return dtReceived; } set { dtReceived = value; } }
        }

        /// <summary>
        /// Backing delegates for the public events below; the add and remove accessors only combine
        /// or remove handlers, and ParseUart invokes them directly, so handlers run inside
        /// ParseUart and an exception thrown by one propagates out of it.
        /// </summary>
        private EventHandler<UartEventArgs> ReceiveStaticDAQ;
        private EventHandler<UartEventArgs> ReceiveDynamicDAQ;
        private EventHandler<TraceEventArgs> ReceiveTrace;
        public event EventHandler<UartEventArgs> ReceiveStaticDAQEventHandler { add { ReceiveStaticDAQ += value; } remove { ReceiveStaticDAQ -= value; } }
        public event EventHandler<UartEventArgs> ReceiveDynamicDAQEventHandler { add { ReceiveDynamicDAQ += value; } remove { ReceiveDynamicDAQ -= value; } }
        public event EventHandler<TraceEventArgs> ReceiveTraceEventHandler { add { ReceiveTrace += value; } remove { ReceiveTrace -= value; } }

        /// <summary>
        /// Swaps prefixes between the device name and the underlying COM name: the getter turns
        /// "COM7" into "USNIFF7", the setter turns "USNIFF12" into "COM12". Both assume the name
        /// starts with the expected prefix; a value shorter than the prefix makes Substring throw.
        /// </summary>
        public override string PortName
        {
            get { return C_PORTNAME_PREFIX + oSerialPort.PortName.Substring("COM".Length); }
            set { oSerialPort.PortName = "COM" + value.Substring(C_PORTNAME_PREFIX.Length); }
        }

        public override EPortType PortType => EPortType.USNIFF;

        /// <summary>
        /// Registers ParseUart as parser and UARTNacCheck as check for channels 0 to 8 inclusive,
        /// nine entries each; ContainsKey skips any channel that already has an entry, so an
        /// existing entry is kept.
        /// </summary>
        public UsniffPortWrapper() : base()
        {
            for (byte bCh = 0; bCh <= 8; bCh++)
            {
                if (!dicParseLookUp.ContainsKey((EChannel)bCh)) dicParseLookUp.Add((EChannel)bCh, new ParseInformation(ParseUart));
                if (!dicNacCheck.ContainsKey((EChannel)bCh)) dicNacCheck.Add((EChannel)bCh, new NackCheck(UARTNacCheck));
            }
        }

        /// <summary>
        /// Dispatches one received frame by command and sub command; every other combination is
        /// ignored. aData must hold at least iPayLoadSize bytes, or Array.Copy throws.
        /// </summary>
        private void ParseUart(byte bChannel, byte bCommand, byte bSubCommand, Int32 iPayLoadSize, byte[] aData)
        {
            Byte[] aSampleData;
            DateTime dtCurrent;
            String sText;
            String[] aTextLines;

            // Command 4 with sub command 2 or 3 is a DAQ sample whose last four payload bytes are
            // a UInt32 timestamp in the machine's byte order; with iPayLoadSize 12 the timestamp
            // is bytes 8 to 11. A payload shorter than four bytes gives a negative index and
            // BitConverter throws.
            if ((bCommand == 4) && ((bSubCommand == 2) || (bSubCommand == 3)))
            {
                aSampleData = new Byte[iPayLoadSize];
                Array.Copy(aData, 0, aSampleData, 0, iPayLoadSize);

                UInt32 uiTimeStamp = BitConverter.ToUInt32(aData, iPayLoadSize - 4);
                // The timestamp is passed to CheckTimeDrift before GetDateTimeSamp converts it,
                // and it also stays in the copied sample data handed to handlers.
                CheckTimeDrift(uiTimeStamp);

                UartEventArgs oEventArgs = new UartEventArgs(bChannel, aSampleData, GetDateTimeSamp(uiTimeStamp));
                // Sub command 2 goes to static DAQ subscribers and 3 to dynamic ones; with no
                // subscriber the null-conditional call does nothing.
                if (bSubCommand == 2) ReceiveStaticDAQ?.Invoke(this, oEventArgs);
                else ReceiveDynamicDAQ?.Invoke(this, oEventArgs);
            }
            else if (bCommand == 3 && bSubCommand == 1)
            {
                // Command 3 sub command 1 carries UTF-8 trace text that can hold several lines; it
                // is split on '\n' with empty entries dropped, so "a\n\nb\n" raises two events,
                // "a" and "b", and a '\r' before '\n' stays at the end of its line.
                aSampleData = new Byte[iPayLoadSize];
                Array.Copy(aData, 0, aSampleData, 0, iPayLoadSize);

                sText = UTF8Encoding.UTF8.GetString(aSampleData);
                aTextLines = sText.Split(new char[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);

                TraceEventArgs oEventArgs;
                foreach (String sLine in aTextLines)
                {
                    oEventArgs = new TraceEventArgs(bChannel, sLine, DateTime.Now);
                    ReceiveTrace?.Invoke(this, oEventArgs);
                }
            }
        }

        /// <summary>
        /// Reads byte 1 as channel, byte 2 as command and byte 3 as sub command, compared against
        /// the same values ParseUart dispatches on. Returns false for channels 0 to 8 when the
        /// command is 3 with any sub command, or 4 with sub command 2, 3, 8 or 9; every other frame
        /// returns true. Byte 3 is only read for command 4, so three bytes suffice otherwise.
        /// </summary>
        private bool UARTNacCheck(byte[] aPayload)
        {
            if (0 <= aPayload[1] && aPayload[1] <= 8)
            {
                switch (aPayload[2])
                {
                    case 3: return false;

                    case 4:
                        switch (aPayload[3])
                        {
                            case 2: case 3: return false;
                            case 8: case 9: return false;
                        }
                        break;
                }
            }

            return true;
        }

        /// <summary>
        /// Logs, then sends a DAQ Stop with a ten-byte zero payload to channels 0 through 7 in
        /// turn, through Write rather than TransferCommand.
        /// </summary>
        protected override void CloseAbstract()
        {
            ShowAndLogDebugMessage("Close()", EDebugLevel.INFORMATION);

            // Stop all DAQs on all channels
            for (Byte bChannel = 0; bChannel < 8; bChannel++)
            {
                Write((EChannel)bChannel, ECommand.DAQ, EDAQCmd.Stop, new Byte[10]);
            }
        }

        /// <summary>
        /// After the trace request it waits 20 ms and empties both serial buffers, then reads the
        /// device timestamp five times, waiting 50 ms and emptying the buffers after each, so late
        /// replies are dropped rather than left for the next request. The results of these
        /// transfers are not checked.
        /// </summary>
        protected override void OpenAbstract()
        {
            byte[] aRcvdPayload = new Byte[4];

            ShowAndLogDebugMessage("Open()", EDebugLevel.INFORMATION);

            // Enable Trace
            TransferData(EChannel.Trace, ECommand.Trace, ETraceCmd.Enable, 1, new Byte[1], 1, out aRcvdPayload);

            Thread.Sleep(20);
            oSerialPort.DiscardInBuffer();
            oSerialPort.DiscardOutBuffer();

            for (int i = 0; i < 5; i++)
            {
                TransferData(EChannel.MISC, ECommand.TimeStampRead, EUSniffCmd.GetTimeStamp, 1, new Byte[1], 4, out aRcvdPayload);
                Thread.Sleep(50);
                oSerialPort.DiscardInBuffer();
                oSerialPort.DiscardOutBuffer();
            }
        }

        /// <summary>
        /// Both GetAvailablePorts and GetPortNames return the same WMI result, so only devices with
        /// the matching IDs are listed, not every COM port.
        /// </summary>
        public override String[] GetAvailablePorts()
        {
            return GetUSniffPorts().ToArray();
        }

        public override String[] GetPortNames()
        {
            return GetUSniffPorts().ToArray();
        }

        /// <summary>
        /// Queries WMI for serial ports whose Plug and Play ID contains both the vendor and the
        /// product ID and returns their names with the prefix; a DeviceID of "COM5" becomes
        /// "USNIFF5". An empty list is returned when none match. System.Management relies on WMI,
        /// so this works on Windows only.
        /// </summary>
        public static List<String> GetUSniffPorts()
        {
            List<String> liSerialPorts = new List<String>();

            string query = @"SELECT * FROM Win32_SerialPort WHERE PNPDeviceID LIKE '%VID_2E77%' AND PNPDeviceID LIKE '%PID_1337%'";

            using (ManagementObjectSearcher searcher = new ManagementObjectSearcher("root\\CIMV2", query))
            using (ManagementObjectCollection results = searcher.Get())
            {
                foreach (ManagementObject obj in results)
                {
                    // Each ManagementObject is disposed once its DeviceID is read; the searcher
                    // and the collection are disposed by the outer using blocks.
                    using (obj)
                    {
                        String sPort = obj["DeviceID"].ToString();
                        // Remove(0, 3) drops the "COM" text, assuming DeviceID starts with it, as
                        // PortName also does.
                        liSerialPorts.Add(C_PORTNAME_PREFIX + sPort.Remove(0, 3));
                    }
                }
            }

            return liSerialPorts;
        }

        /// <summary>
        /// Sends Enable with payload 0x01 on the trace channel and expects 0x01 back in the first
        /// reply byte; any other byte turns the result into FUNKTION_FAIL even when the transfer
        /// itself reported success.
        /// </summary>
        public SCommunicationError EnableTrace()
        {
            SCommunicationError ceResult;
            byte[] aPayload = new Byte[1];

            ShowAndLogDebugMessage("EnableTrace_x", EDebugLevel.INFORMATION);

            ceResult = TransferData(EChannel.Trace, ECommand.Trace, ETraceCmd.Enable, 1, new byte[] { 0x01 }, 1, out aPayload);
            if (aPayload[0] != 0x01)
                ceResult = new SCommunicationError(ECommunicationError.FUNKTION_FAIL);

            return ceResult;
        }

        /// <summary>
        /// Same as EnableTrace() but on the given channel number, cast straight to EChannel without
        /// a range check.
        /// </summary>
        public SCommunicationError EnableTrace(Int32 iChannel)
        {
            SCommunicationError ceResult;
            byte[] aPayload = new Byte[1];

            ShowAndLogDebugMessage("EnableTrace_" + iChannel.ToString(), EDebugLevel.INFORMATION);

            ceResult = TransferData((EChannel)iChannel, ECommand.Trace, ETraceCmd.Enable, 1, new byte[] { 0x01 }, 1, out aPayload);
            if (aPayload[0] != 0x01)
                ceResult = new SCommunicationError(ECommunicationError.FUNKTION_FAIL);

            return ceResult;
        }

        /// <summary>
        /// Uses the same Enable sub command with payload 0x00, and succeeds only when the first
        /// reply byte is 0x00.
        /// </summary>
        public SCommunicationError DisableTrace()
        {
            SCommunicationError ceResult;
            byte[] aPayload = new Byte[1];

            ShowAndLogDebugMessage("EnableTrace_x", EDebugLevel.INFORMATION);

            ceResult = TransferData(EChannel.Trace, ECommand.Trace, ETraceCmd.Enable, 1, new Byte[1], 1, out aPayload);
            if (aPayload[0] != 0x00)
                ceResult = new SCommunicationError(ECommunicationError.FUNKTION_FAIL);

            return ceResult;
        }

        /// <summary>
        /// Channel variant of DisableTrace, with the same 0x00 check on the reply.
        /// </summary>
        public SCommunicationError DisableTrace(Int32 iChannel)
        {
            SCommunicationError ceResult;
            byte[] aPayload = new Byte[1];

            ShowAndLogDebugMessage("EnableTrace_" + iChannel.ToString(), EDebugLevel.INFORMATION);

            ceResult = TransferData((EChannel)iChannel, ECommand.Trace, ETraceCmd.Enable, 1, new Byte[1], 1, out aPayload);
            if (aPayload[0] != 0x00)
                ceResult = new SCommunicationError(ECommunicationError.FUNKTION_FAIL);

            return ceResult;
        }

        /// <summary>
        /// Puts the low 16 bits of the module number in the first two payload bytes, high byte
        /// first: 0x1234 becomes {0x12, 0x34, 0, ...}, higher bits are dropped, and the remaining
        /// eight bytes stay zero.
        /// </summary>
        public SCommunicationError EnableTraceModule(Int32 iModule)
        {
            Byte[] aData = new Byte[10];
            Byte[] aPayload = new Byte[4];

            ShowAndLogDebugMessage("EnableTraceModule_x", EDebugLevel.INFORMATION);

            aData[0] = (Byte)((iModule & 0xFF00) >> 8);
            aData[1] = (Byte)(iModule & 0x00FF);

            return TransferCommand(EChannel.Trace, ECommand.Trace, ETraceCmd.EnableModule, 10, aData);
        }

        /// <summary>
        /// Channel variant with the same high-byte-first module encoding.
        /// </summary>
        public SCommunicationError EnableTraceModule(Int32 iChannel, Int32 iModule)
        {
            Byte[] aData = new Byte[10];
            Byte[] aPayload = new Byte[4];

            ShowAndLogDebugMessage("EnableTraceModule_" + iChannel.ToString(), EDebugLevel.INFORMATION);

            aData[0] = (Byte)((iModule & 0xFF00) >> 8);
            aData[1] = (Byte)(iModule & 0x00FF);

            return TransferCommand((EChannel)iChannel, ECommand.Trace, ETraceCmd.EnableModule, 10, aData);
        }

        /// <summary>
        /// Sends only the low byte of the level in payload byte 0, so 258 is sent as 2.
        /// </summary>
        public SCommunicationError SetTraceLevel(Int32 iChannel, Int32 iLevel)
        {
            Byte[] aData = new Byte[10];
            Byte[] aPayload = new Byte[4];

            ShowAndLogDebugMessage("EnableTraceModule_" + iChannel.ToString(), EDebugLevel.INFORMATION);

            aData[0] = (Byte)((iLevel & 0x00FF));

            return TransferCommand((EChannel)iChannel, ECommand.Trace, ETraceCmd.SetLevel, 10, aData);
        }

        /// <summary>
        /// DAQ control commands: overloads without a channel target EChannel.DAQ and do not log,
        /// those with a channel cast it to EChannel and log first. Each sends a ten-byte zero
        /// payload and returns the status from TransferCommand.
        /// </summary>
        public SCommunicationError StartDAQ()
        {
            return TransferCommand(EChannel.DAQ, ECommand.DAQ, EDAQCmd.Start, 10, new byte[10]);
        }

        public SCommunicationError StartDAQ(Int32 iChannel)
        {
            ShowAndLogDebugMessage("StartDAQ_" + iChannel.ToString(), EDebugLevel.INFORMATION);
            return TransferCommand((EChannel)iChannel, ECommand.DAQ, EDAQCmd.Start, 10, new byte[10]);
        }

        public SCommunicationError StopDAQ()
        {
            return TransferCommand(EChannel.DAQ, ECommand.DAQ, EDAQCmd.Stop, 10, new byte[10]);
        }

        public SCommunicationError StopDAQ(Int32 iChannel)
        {
            ShowAndLogDebugMessage("StopDAQ_" + iChannel.ToString(), EDebugLevel.INFORMATION);
            return TransferCommand((EChannel)iChannel, ECommand.DAQ, EDAQCmd.Stop, 10, new byte[10]);
        }

        public SCommunicationError InitDAQList()
        {
            return TransferCommand(EChannel.DAQ, ECommand.DAQ, EDAQCmd.InitList, 10, new byte[10]);
        }

        public SCommunicationError InitDAQList(Int32 iChannel)
        {
            ShowAndLogDebugMessage("InitDAQ_" + iChannel.ToString(), EDebugLevel.INFORMATION);
            return TransferCommand((EChannel)iChannel, ECommand.DAQ, EDAQCmd.InitList, 10, new byte[10]);
        }

        /// <summary>
        /// Packs up to ten parameters one byte each into the ten-byte payload; more than ten is
        /// rejected before anything is sent, fewer leave trailing zeros, and each value keeps only
        /// its low byte, so {5, 300} is sent as {0x05, 0x2C, 0, ...}.
        /// </summary>
        public SCommunicationError SetStaticList(List<Int32> liStaticParameter)
        {
            byte[] aStaticList = new byte[10];
            Int32 iCnt = 0;

            if (liStaticParameter.Count > 10)
                return new SCommunicationError(ECommunicationError.BAD_PARAMETER_ERROR);

            liStaticParameter.ForEach((x) => aStaticList[iCnt++] = (Byte)x);

            return TransferCommand(EChannel.DAQ, ECommand.DAQ, EDAQCmd.SetStaticList, 10, aStaticList);
        }

        /// <summary>
        /// Channel variant; the count check comes before the log, so a rejected list leaves no log
        /// entry.
        /// </summary>
        public SCommunicationError SetStaticList(Int32 iChannel, List<Int32> liStaticParameter)
        {
            byte[] aStaticList = new byte[10];
            Int32 iCnt = 0;

            if (liStaticParameter.Count > 10)
                return new SCommunicationError(ECommunicationError.BAD_PARAMETER_ERROR);

            ShowAndLogDebugMessage("SetStaticList_" + iChannel.ToString(), EDebugLevel.INFORMATION);
            liStaticParameter.ForEach((x) => aStaticList[iCnt++] = (Byte)x);

            return TransferCommand((EChannel)iChannel, ECommand.DAQ, EDAQCmd.SetStaticList, 10, aStaticList);
        }

        /// <summary>
        /// Sends each entry as its own SetDynamicList request and stops at the first error,
        /// returning it; entries sent before it are not undone. An empty list returns OK without
        /// sending anything.
        /// </summary>
        public SCommunicationError SetDynamicList(List<Tuple<Byte, Byte, Int64>> liDynamicParameter)
        {
            SCommunicationError ceResult = new SCommunicationError(ECommunicationError.OK);

            foreach ((Byte bID, Byte bSize, Int64 iAddress) in liDynamicParameter)
            {
                ceResult = SetDynamicList(bID, bSize, iAddress);

                if (ceResult.IsError) break;
            }

            return ceResult;
        }

        /// <summary>
        /// Payload is UID, size, then the first four bytes of the eight-byte BitConverter output,
        /// which on a little-endian machine are the low 32 bits: address 0x20001000 fills bytes 2
        /// to 5 with {0x00, 0x10, 0x00, 0x20}. Bytes 6 to 9 stay zero.
        /// </summary>
        public SCommunicationError SetDynamicList(Byte iUID, Byte iSize, Int64 uAddress)
        {
            byte[] aDynamicList = new byte[10];

            aDynamicList[0] = iUID;
            aDynamicList[1] = iSize;
            Array.Copy(BitConverter.GetBytes(uAddress), 0, aDynamicList, 2, 4);

            return TransferCommand(EChannel.DAQ, ECommand.DAQ, EDAQCmd.SetDynamicList, 10, aDynamicList);
        }

        /// <summary>
        /// Channel variant of the list overload, taking value tuples and using the same
        /// stop-at-first-error rule.
        /// </summary>
        public SCommunicationError SetDynamicList(Int32 iChannel, List<(Byte bID, Byte bSize, Int64 iAddress)> liDynamicParameter)
        {
            SCommunicationError ceResult = new SCommunicationError(ECommunicationError.OK);

            foreach ((Byte bID, Byte bSize, Int64 iAddress) in liDynamicParameter)
            {
                ceResult = SetDynamicList(iChannel, bID, bSize, iAddress);

                if (ceResult.IsError) break;
            }

            return ceResult;
        }

        /// <summary>
        /// Channel variant with the same UID, size and four-byte address layout.
        /// </summary>
        public SCommunicationError SetDynamicList(Int32 iChannel, Byte iUID, Byte iSize, Int64 uAddress)
        {
            byte[] aDynamicList = new byte[10];

            aDynamicList[0] = iUID;
            aDynamicList[1] = iSize;
            ShowAndLogDebugMessage("SetDynamicList_" + iChannel.ToString(), EDebugLevel.INFORMATION);
            Array.Copy(BitConverter.GetBytes(uAddress), 0, aDynamicList, 2, 4);

            return TransferCommand((EChannel)iChannel, ECommand.DAQ, EDAQCmd.SetDynamicList, 10, aDynamicList);
        }

        /// <summary>
        /// Accepts 0 to 65535 and writes it as two bytes in the machine's byte order; 1000 becomes
        /// {0xE8, 0x03} on a little-endian machine. Values outside the range return
        /// BAD_PARAMETER_ERROR without sending.
        /// </summary>
        public SCommunicationError SetTimeslice(Int32 iTimeslice)
        {
            byte[] aDynamicList = new byte[10];

            if ((iTimeslice < UInt16.MinValue) || (iTimeslice > UInt16.MaxValue))
                return new SCommunicationError(ECommunicationError.BAD_PARAMETER_ERROR);

            Array.Copy(BitConverter.GetBytes((UInt16)Convert.ToUInt32(iTimeslice)), 0, aDynamicList, 0, 2);

            return TransferCommand(EChannel.DAQ, ECommand.DAQ, EDAQCmd.SetTimeslice, 10, aDynamicList);
        }

        /// <summary>
        /// Channel variant with the same range check and encoding.
        /// </summary>
        public SCommunicationError SetTimeslice(Int32 iChannel, Int32 iTimeslice)
        {
            byte[] aDynamicList = new byte[10];

            if ((iTimeslice < UInt16.MinValue) || (iTimeslice > UInt16.MaxValue))
                return new SCommunicationError(ECommunicationError.BAD_PARAMETER_ERROR);

            ShowAndLogDebugMessage("SetTimeslice_" + iChannel.ToString(), EDebugLevel.INFORMATION);
            Array.Copy(BitConverter.GetBytes((UInt16)Convert.ToUInt32(iTimeslice)), 0, aDynamicList, 0, 2);

            return TransferCommand((EChannel)iChannel, ECommand.DAQ, EDAQCmd.SetTimeslice, 10, aDynamicList);
        }

        /// <summary>
        /// vDaq stays 0.0 unless the transfer succeeds; then the first reply byte is the major and
        /// the second the minor part, so reply {1, 4} gives 1.4.
        /// </summary>
        public SCommunicationError GetDAQVersion(Int32 iChannel, out Version vDaq)
        {
            SCommunicationError ceResult = new SCommunicationError(ECommunicationError.OK);
            byte[] aResult = new byte[2];

            ShowAndLogDebugMessage("GetDAQVersion_" + iChannel.ToString(), EDebugLevel.INFORMATION);
            vDaq = new Version(0, 0);
            ceResult = TransferData((EChannel)iChannel, ECommand.DAQ, EDAQCmd.GetDAQVersion, 10, new byte[10], 2, out aResult);
            if (!ceResult.IsError)
            {
                vDaq = new Version(aResult[0], aResult[1]);
            }

            return ceResult;
        }

        /// <summary>
        /// Sends the low byte of the ID and reads iSize reply bytes; after a successful transfer
        /// the result is OK only if the first reply byte is 0x06, otherwise BAD_COMMAND_CALL_ERROR.
        /// iSize must be at least 1 for that check.
        /// </summary>
        public SCommunicationError StaticStimulus(Int32 iValueToRead, Int32 iSize, out Byte[] aReadData)
        {
            SCommunicationError ceResult;
            byte[] aData = new byte[10];
            aReadData = new Byte[iSize];

            aData[0] = (Byte)iValueToRead;

            ceResult = TransferData(EChannel.DAQ, ECommand.DAQ, EDAQCmd.StaticStimulus, 10, aData, iSize, out aReadData);
            if (ceResult.IsError) return ceResult;
            else return new SCommunicationError((aReadData[0] == 0x06) ? ECommunicationError.OK : ECommunicationError.BAD_COMMAND_CALL_ERROR);
        }

        /// <summary>
        /// Channel variant; once the transfer succeeds it returns OK without looking at the reply
        /// bytes.
        /// </summary>
        public SCommunicationError StaticStimulus(Int32 iChannel, Int32 iValueToRead, Int32 iSize, out Byte[] aReadData)
        {
            SCommunicationError ceResult;
            byte[] aData = new byte[10];
            aReadData = new Byte[iSize];

            aData[0] = (Byte)iValueToRead;

            ceResult = TransferData((EChannel)iChannel, ECommand.DAQ, EDAQCmd.StaticStimulus, 10, aData, iSize, out aReadData);
            if (ceResult.IsError) return ceResult;
            else return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>
        /// Same pattern as StaticStimulus with the DynamicStimulus sub command, including the 0x06
        /// check on the first reply byte.
        /// </summary>
        public SCommunicationError DynamicStimulus(Int32 IDynamicUUID, Int32 iSize, out Byte[] aReadData)
        {
            SCommunicationError ceResult;
            byte[] aData = new byte[10];
            aReadData = new Byte[iSize];

            aData[0] = (Byte)IDynamicUUID;

            ceResult = TransferData(EChannel.DAQ, ECommand.DAQ, EDAQCmd.DynamicStimulus, 10, aData, iSize, out aReadData);
            if (ceResult.IsError) return ceResult;
            else return new SCommunicationError((aReadData[0] == 0x06) ? ECommunicationError.OK : ECommunicationError.BAD_COMMAND_CALL_ERROR);
        }

        /// <summary>
        /// Channel variant; like the channel StaticStimulus, it does not inspect the reply bytes.
        /// </summary>
        public SCommunicationError DynamicStimulus(Int32 iChannel, Int32 IDynamicUUID, Int32 iSize, out Byte[] aReadData)
        {
            SCommunicationError ceResult;
            byte[] aData = new byte[10];
            aReadData = new Byte[iSize];

            aData[0] = (Byte)IDynamicUUID;

            ceResult = TransferData((EChannel)iChannel, ECommand.DAQ, EDAQCmd.DynamicStimulus, 10, aData, iSize, out aReadData);
            if (ceResult.IsError) return ceResult;
            else return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>
        /// Accepts a size of 1 to 4 bytes, then sends the first four bytes of the address's
        /// eight-byte BitConverter output, the low 32 bits on a little-endian machine, followed by
        /// the size in byte 4.
        /// </summary>
        public SCommunicationError ServiceSetAddress(Int32 iChannel, UInt64 lAddress, Int32 iSize)
        {
            SCommunicationError ceResult = new SCommunicationError(ECommunicationError.OK);
            byte[] aData = new byte[5];

            if (iSize < 1 || iSize > 4)
            {
                return new SCommunicationError(ECommunicationError.BAD_PARAMETER_ERROR);
            }

            Array.Copy(BitConverter.GetBytes(lAddress), 0, aData, 0, 4);
            aData[4] = (Byte)iSize;
            ShowAndLogDebugMessage("ServiceSetAddress" + iChannel.ToString(), EDebugLevel.INFORMATION);
            return TransferCommand((EChannel)iChannel, ECommand.Service, EServiceCmd.RAM_Set_Address, 10, aData);
        }

        /// <summary>
        /// Always requests four reply bytes and returns only the first iSize of them; with iSize 2
        /// and reply {a, b, c, d}, aReadData is {a, b}. aReadData stays null on a bad size or a
        /// failed transfer.
        /// </summary>
        public SCommunicationError ServiceRAMRead(Int32 iChannel, Int32 iSize, out Byte[] aReadData)
        {
            SCommunicationError ceResult = new SCommunicationError(ECommunicationError.OK);
            byte[] aData = new byte[4];
            aReadData = null;

            if (iSize < 1 || iSize > 4)
            {
                return new SCommunicationError(ECommunicationError.BAD_PARAMETER_ERROR);
            }

            ShowAndLogDebugMessage("ServiceRAMRead" + iChannel.ToString(), EDebugLevel.INFORMATION);
            ceResult = TransferData((EChannel)iChannel, ECommand.Service, EServiceCmd.RAM_Read, 10, new byte[10], 4, out aData);
            if (ceResult.IsError)
            {
                return ceResult;
            }
            aReadData = new byte[iSize];
            Array.Copy(aData, 0, aReadData, 0, iSize);

            return ceResult;
        }

        /// <summary>
        /// Payload bytes 0 to 3 hold the mask and bytes 4 to 7 the data, each padded with zeros
        /// past iSize: iSize 2, mask {0xFF, 0x0F} and data {0x12, 0x34} give {0xFF, 0x0F, 0, 0,
        /// 0x12, 0x34, 0, 0}. Both arrays must have exactly iSize entries, 1 to 4, and a null array
        /// throws when its Length is read.
        /// </summary>
        public SCommunicationError ServiceRAMWrite(Int32 iChannel, Int32 iSize, byte[] aWriteData, byte[] aMask)
        {
            SCommunicationError ceResult = new SCommunicationError(ECommunicationError.OK);
            byte[] aData = new byte[8];

            if (iSize < 1 || iSize > 4 || iSize != aWriteData.Length || iSize != aMask.Length)
            {
                return new SCommunicationError(ECommunicationError.BAD_PARAMETER_ERROR);
            }

            for (int i = 0; i < iSize; i++)
            {
                aData[i] = aMask[i];
                aData[4 + i] = aWriteData[i];
            }
            for (int i = iSize; i < 4; i++)
            {
                aData[i] = 0;
                aData[4 + i] = 0;
            }

            ShowAndLogDebugMessage("ServiceRAMWrite" + iChannel.ToString(), EDebugLevel.INFORMATION);
            ceResult = TransferCommand((EChannel)iChannel, ECommand.Service, EServiceCmd.RAM_Write, 10, aData);

            return ceResult;
        }

        /// <summary>
        /// Switches the debug relays on the board.
        /// </summary>
        /// <param name="bOn">false switch off, true switch on</param>
        /// <returns>Communication error</returns>
        public SCommunicationError DebugFunction(Boolean bOn)
        {
            // Sent on channel 0 with a two-byte payload: 0x02, then 0x02 for on or 0x00 for off.
            return TransferCommand((EChannel)0, ECommand.Test, ETest.DEBUG_Releais, 2, new byte[] { 0x02, (Byte)(bOn ? 0x02 : 0x00) });
        }
    }
}
