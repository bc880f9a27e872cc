/*
 * Runs a bootloader protocol over a shared LIN port wrapper. It sets up the port, finds and
 * renumbers bus nodes, connects one device or a multicast group, and sends flash data in frames of
 * at most eight bytes. Command exchanges such as node queries go through TransferRawDataShared,
 * which writes one frame to the send frame ID and may read a reply from the receive frame ID.
 * Instance traffic goes through Write and Read: these hand the frame to the multicast Container
 * when one is set, and to the LIN port when none is. Static overloads take the port as an
 * argument, so node search and renumbering can run without an instance. Search4Slaves saves the
 * port settings, reconfigures the port, probes node addresses 0 to 7 and then restores the
 * settings.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO.Ports;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.LIN.Base;
using GarroVik.Communication.LIN.DataTypes;
using GarroVik.Communication.Wrapper;
using GarroVik.Communication.Wrapper.Base;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.Communication.Wrapper.LIN.DataTypes;
using GarroVik.FlashTool.DataTypes;
using System.Diagnostics;
using de.lorrezo.LIN.Devices;

namespace GarroVik.Communication.LIN.BL
{
    /// <summary>
    /// Specializes the inherited bootloader flow for LIN. The overrides supply the transfer
    /// primitives, timeout and baud-rate handling and the connect command, and IMulticastBLDevice
    /// lets a MulticastBLContainer send one frame for several devices.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class UnknownMISADEXBootloaderOnLIN : UnknownMISADEXBootloader, IMulticastBLDevice
    {
        #region Constants

        private const int WAIT_THREAD_SLEEP_TIME = 10;
        private const int RECEIVE_THREAD_SLEEP_TIME = 5;
        /// <summary>
        /// Default port timeouts. The constructors copy them into iTimeoutRead and iTimeoutWrite,
        /// and the static probes pass them straight to InitSerialInterface.
        /// </summary>
        private const int TIMEOUT_READ = 30;
        private const int TIMEOUT_WRITE = 30;
        private const int TIMEOUT_CONNECTION_CHECK = 100;

		private const int TIMEOUT_PARAMETER_COMMIT = 1000;

		private const int TRANSFER_RETRIES_RAW_PACKET = 0;
        private const int TRANSFER_RETRIES_DATA = 2;
        private const int TRANSFER_RETRIES_CONNECTION_CHECK = 5;

        /// <summary>
        /// Passed to Thread.Sleep, so it is a 500 ms pause after a successful enumeration command
        /// before the bus is used again.
        /// </summary>
        private const int DISCONNECT_DELAY = 500;

		#endregion

        #region Debug Output

        /// <summary>
        /// Tags the message with this device's port, plus the caller's file, member and line, which
        /// the caller-info attributes fill in, and hands it to the static logger.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null,
            [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
            [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the text in a Lazy so that every overload ends in the single Lazy<string> form
            // below.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
            [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // All debug output ends here. The debug name and thread ID are wrapped as Lazy values,
            // in the same way as the message.
            Communication.ShowAndLogDebugMessage(
                new Lazy<string>(() => C_DEBUG_NAME),
                new Lazy<string>(() => Communication.GetThreadID()),
                s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// The hex text is built inside the Lazy. BitConverter.ToString gives hyphen-separated
        /// pairs, e.g. {0xC1, 0x00} becomes "C1-00", and a null or empty array becomes
        /// "null|empty".
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data,
            [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(
                new Lazy<string>(() => s + " : " + ((data != null && data.Length != 0) ? BitConverter.ToString(data) : "null|empty")),
                iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
        }

        #endregion

		#region Properties

		/// <summary>
		/// Hides the base class name with 'new'. The static log path in this class always uses this
		/// value.
		/// </summary>
		private new static string C_DEBUG_NAME = "UNKNOWN_MISADEX_BL_LIN";

		/// <summary>
		/// A plain cast: if Serial is not an ISharedPortWrapperLIN, each access throws
		/// InvalidCastException.
		/// </summary>
		protected ISharedPortWrapperLIN LINSerial
        {
            get { return (ISharedPortWrapperLIN)Serial; }
        }

        public IPortWrapper SerialPort
        {
            get { return this.Serial; }
        }

        protected override int FlashDataRetries
        {
            get { return 3; }
        }
		
		#endregion

		#region Multicast

		/// <summary>
		/// Read from the bootloader version info each time, so it is only meaningful after that
		/// info has been filled.
		/// </summary>
		public bool MulticastSupport
        {
            get
            {
                return BootloaderVersionInfo.MultiCastSupport;
            }
        }
        /// <summary>
        /// Multicast mode means only that a Container is set. That switches Write, Read and
        /// GetConnectionCommand to the container path, and it limits some sends and sleeps to the
        /// master device.
        /// </summary>
        public bool MulticastActive
        {
            get { return this.Container != null; }
        }
        public MulticastBLContainer Container { get; set; }
        /// <summary>
        /// Multicast uses the same send frame ID as unicast traffic. Only the payload, built in
        /// GetConnectionCommand, differs.
        /// </summary>
        public byte[] MultiCastSendAddress
        {
            get { return PID_BIN_BOOTLOADER_MISADEX_SEND; }
        }

        #endregion

		#region Construction/Destruction

		/// <summary>
		/// The getter derives its value from the baud rate alone: above 20000 baud it returns 5,
		/// otherwise 15. The setter passes its value on to the base class.
		/// </summary>
		public override int ReadTimeout
        {
            get
            {
                int iReadTimeout = 30; // 30 ms

                // With a null SerialPort the '?.' gives a null int?, and 'null > 20000' is false,
                // so the result is 15. At exactly 20000 baud the result is also 15.
                if ((this.SerialPort?.BaudRate > 20000))
                {
                    iReadTimeout = 5;
                }
                else
                {
                    iReadTimeout = 15;
                }

                return iReadTimeout;
            }
            set { base.ReadTimeout = value; }
        }

        public UnknownMISADEXBootloaderOnLIN(ISharedPortWrapperLIN oSerialInterfaceInstance, byte bNodeAddress) :
            base(oSerialInterfaceInstance, bNodeAddress)
        {
            // InitSerialInterface() reads these instance fields, and RecalcTimeoutForTranferData
            // later replaces them.
            this.iTimeoutRead = TIMEOUT_READ;
            this.iTimeoutWrite = TIMEOUT_WRITE;
        }

        public UnknownMISADEXBootloaderOnLIN(ISharedPortWrapperLIN oSerialInterfaceInstance, byte bNodeAddress,
            Action<string> dInfoUpdate, Action<int> dPercentageUpdate)
            : base(oSerialInterfaceInstance, bNodeAddress, dInfoUpdate, dPercentageUpdate)
        {
            this.iTimeoutRead = TIMEOUT_READ;
            this.iTimeoutWrite = TIMEOUT_WRITE;
        }

        public UnknownMISADEXBootloaderOnLIN(ISharedPortWrapperLIN oSerialInterfaceInstance, Action<string> dInfoUpdate, Action<int> dPercentageUpdate)
            : base(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        {
            this.iTimeoutRead = TIMEOUT_READ;
            this.iTimeoutWrite = TIMEOUT_WRITE;
        }

        /// <summary>
        /// Disconnect runs on the finalizer thread. Any exception is caught here, because an
        /// exception escaping a finalizer would end the process.
        /// </summary>
        ~UnknownMISADEXBootloaderOnLIN()
        {
            try
            {
                Disconnect();
            }
            catch (Exception e)
            {

            }
        }

		#endregion

		#region Get Infos

		public override EBootloaderClasses GetDeviceType()
        {
            return EBootloaderClasses.MISADEX_LIN;
        }

        #endregion

        #region Serial Interface

        /// <summary>
        /// Uses the current instance timeouts, which may already have been raised by
        /// RecalcTimeoutForTranferData.
        /// </summary>
        public override SCommunicationError InitSerialInterface()
        {
            return InitSerialInterface(this.Serial, this.iTimeoutRead, this.iTimeoutWrite);
        }

        /// <summary>
        /// Clears both buffers and sets 20000 baud, 8 data bits, no parity, one stop bit and the
        /// given timeouts. It then switches the LIN wrapper into master mode and records the
        /// bootloader port mode, so that later calls skip the switch. Line settings and timeouts
        /// are applied before the early return, so a repeated call still resets them.
        /// </summary>
        public static SCommunicationError InitSerialInterface(IPortWrapper oSerialPort, int iReadTimeout = TIMEOUT_READ, int iWriteTimeout = TIMEOUT_WRITE)
		{
			try
            {

                oSerialPort.DiscardOutBuffer();
                oSerialPort.DiscardInBuffer();

                oSerialPort.BaudRate = 20000;
                oSerialPort.Parity = Parity.None;
                oSerialPort.DataBits = 8;
                oSerialPort.StopBits = StopBits.One;

                oSerialPort.ReadTimeout = iReadTimeout;
                oSerialPort.WriteTimeout = iWriteTimeout;

				// The port is already in bootloader mode, so the master-mode switch is skipped.
				if (oSerialPort.ActivePortMode == EPortMode.BABYLIN_XMODEM_BOOTLOADER)
				{
					return new SCommunicationError(ECommunicationError.NO_ERROR);
				}

                // A port that is not an ISharedPortWrapperLIN throws here, and the catch below
                // turns that into BUS_ERROR.
                var oLIN = (ISharedPortWrapperLIN)oSerialPort;

                // On a failed switch the port mode is left unchanged, so the next call tries the
                // switch again.
                if ((oLIN.SwitchMode(ELINType.LIN_Master)).IsError)
                {
                    return new SCommunicationError(ECommunicationError.NO_FUNCTION);
                }

				oSerialPort.ActivePortMode = EPortMode.BABYLIN_XMODEM_BOOTLOADER;
            }
            catch (Exception e)
            {
                // Any exception, including the failed cast above, comes back as BUS_ERROR carrying
                // the exception.
                return new SCommunicationError(ECommunicationError.BUS_ERROR, e);
            }

            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }
        #endregion

        #region Manage Nodes

        public bool CheckUnassingedNodes(out bool bBusCollisionDetected)
        {
            return CheckUnassingedNodes(LINSerial, out bBusCollisionDetected);
        }

        /// <summary>
        /// Sends C1 FE 00, a query to node address 0xFE, which is the address UnassignNode moves
        /// nodes to, and expects an 8-byte reply whose first byte is exactly 0x42 (not masked). It
        /// returns true when that reply arrives or when the port reports a bus collision, since a
        /// collision suggests several nodes answered. It returns false only when the exchange or
        /// the reply check failed and there was no collision.
        /// </summary>
        public static bool CheckUnassingedNodes(ISharedPortWrapperLIN oLINSerial, out bool bBusCollisionDetected)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            byte[] aWriteBuffer = new byte[3];
            byte[] aReadBuffer = new byte[8];

            aWriteBuffer[0] = 0xC1;
            aWriteBuffer[1] = 0xFE;
            aWriteBuffer[2] = 0x00;

            oError = TransferRawDataShared(oLINSerial, aWriteBuffer, 3, out aReadBuffer, 8);

            // TransferRawDataShared fills aReadBuffer with eight zero bytes before sending, so a
            // failed write also ends here as CHECKSUM. The length test comes first so that the
            // index access is guarded.
            if ((aReadBuffer.Length < 8) || (aReadBuffer[0] != 0x42))
            {
                oError = new SCommunicationError(ECommunicationError.CHECKSUM);
            }

            // Read from the port after the exchange, so it reflects this query.
            bBusCollisionDetected = oLINSerial.BusCollisionDetected;

            if (oError.IsError && !bBusCollisionDetected)
            {
                return false;
            }

            return true;
        }

        public SCommunicationError ReAssignNode(byte bNodeAddress, byte bNewNodeAddress)
        {
            return ReAssignNode(LINSerial, bNodeAddress, bNewNodeAddress);
        }

        /// <summary>
        /// Sends C1, old address, 02, new address and reads an 8-byte reply. The reply content is
        /// not checked; only the transfer result is returned. A port that is not LIN gets
        /// NOT_IMPLEMENTED before any bus traffic.
        /// </summary>
        public static SCommunicationError ReAssignNode(IPortWrapper oLINSerial, byte bNodeAddress, byte bNewNodeAddress)
        {
            byte[] aWriteBuffer = new byte[4];
            byte[] aReadBuffer = new byte[8];

            if (!(oLINSerial is ISharedPortWrapperLIN))
            {
                return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
            }

            ISharedPortWrapperLIN oSerial = (ISharedPortWrapperLIN)oLINSerial;

            aWriteBuffer[0] = 0xC1;
            aWriteBuffer[1] = bNodeAddress;
            aWriteBuffer[2] = 0x02;
            aWriteBuffer[3] = bNewNodeAddress;

            return TransferRawDataShared(oSerial, aWriteBuffer, 4, out aReadBuffer, 8);
        }

        public SCommunicationError UnassignNode(byte bNodeAddress)
        {
            return UnassignNode(LINSerial, bNodeAddress);
        }

        /// <summary>
        /// The same command as ReAssignNode, with the new address fixed at 0xFE, the address
        /// CheckUnassingedNodes queries.
        /// </summary>
        private static SCommunicationError UnassignNode(ISharedPortWrapperLIN oLINSerial, byte bNodeAddress)
        {
            byte[] aWriteBuffer = new byte[4];
            byte[] aReadBuffer = new byte[8];

            aWriteBuffer[0] = 0xC1;
            aWriteBuffer[1] = bNodeAddress;
            aWriteBuffer[2] = 0x02;
            aWriteBuffer[3] = 0xFE;

            return TransferRawDataShared(oLINSerial, aWriteBuffer, 4, out aReadBuffer, 8);
        }

        /// <summary>
        /// Sends a single C0 byte with no reply expected (read count 0). The 500 ms pause follows
        /// only when the write succeeded.
        /// </summary>
        private SCommunicationError StartNodeEnumeration()
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            byte[] aWriteBuffer = new byte[1];
            aWriteBuffer[0] = 0xC0;

            oError = TransferRawData(aWriteBuffer, 1, out _, 0);

            if (!oError.IsError)
            {
                Thread.Sleep(DISCONNECT_DELAY);
            }

            return oError;
        }

        /// <summary>
        /// Sends C0 00 through the instance path, so in multicast mode the frame goes through the
        /// Container. The pause follows only on success.
        /// </summary>
        public SCommunicationError EnumerateAllNodes()
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aWriteBuffer = new byte[2];

            aWriteBuffer[0] = 0xC0;
            aWriteBuffer[1] = 0x00;

            oError = TransferRawData(aWriteBuffer, 2, out _, 0);

            if (!oError.IsError)
            {
                Thread.Sleep(DISCONNECT_DELAY);
            }

            return oError;
        }

        public SCommunicationError EnumerateNewNodes(byte highestOccupiedNodeIndex)
        {
            return EnumerateNewNodes(LINSerial, highestOccupiedNodeIndex);
        }

        /// <summary>
        /// Sends C0 01 followed by the highest occupied node index. It calls ForceInstantSend on
        /// the port before the frame is written.
        /// </summary>
        public static SCommunicationError EnumerateNewNodes(IPortWrapper oLINSerial, byte highestOccupiedNodeIndex)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aWriteBuffer = new byte[3];

            if (!(oLINSerial is ISharedPortWrapperLIN))
            {
                return new SCommunicationError(ECommunicationError.NOT_IMPLEMENTED);
            }

            ISharedPortWrapperLIN oSerial = (ISharedPortWrapperLIN)oLINSerial;

            oSerial.ForceInstantSend();

            aWriteBuffer[0] = 0xC0;
            aWriteBuffer[1] = 0x01;
            aWriteBuffer[2] = highestOccupiedNodeIndex;

            oError = TransferRawDataShared(oSerial, aWriteBuffer, 3, out _, 0);

            if (!oError.IsError)
            {
                // After the pause, any bytes that arrived are cleared, so they do not end up in
                // the next read.
                Thread.Sleep(DISCONNECT_DELAY);
                oSerial.ClearBuffers();
            }

            return oError;
        }

        public SCommunicationError ReEnumerateNewNodes(byte highestOccupiedNodeIndex, byte minNodeAddr, byte maxNodeAddr)
        {
            return ReEnumerateNewNodes(LINSerial, highestOccupiedNodeIndex, minNodeAddr, maxNodeAddr);
        }

        /// <summary>
        /// Sends C0 02, the lower bound, the upper bound and the highest occupied index. The bounds
        /// are put in order first, e.g. min 7 and max 2 are sent as 02 07.
        /// </summary>
        public static SCommunicationError ReEnumerateNewNodes(
            ISharedPortWrapperLIN oLINSerial, byte highestOccupiedNodeIndex, byte minNodeAddr, byte maxNodeAddr)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aWriteBuffer = new byte[5];

            aWriteBuffer[0] = 0xC0;
            aWriteBuffer[1] = 0x02;
            aWriteBuffer[2] = Math.Min(minNodeAddr, maxNodeAddr);
            aWriteBuffer[3] = Math.Max(minNodeAddr, maxNodeAddr);
            aWriteBuffer[4] = highestOccupiedNodeIndex;

            oError = TransferRawDataShared(oLINSerial, aWriteBuffer, 5, out _, 0);

            if (!oError.IsError)
            {
                Thread.Sleep(DISCONNECT_DELAY);
            }

            return oError;
        }

        /// <summary>
        /// Unlike the static overload, this goes straight to the search, without reinitializing the
        /// port or saving and restoring its settings.
        /// </summary>
        public SCommunicationError Search4Slaves(out List<byte> lbSlaveList, out bool bBusCollisionDetected)
        {
            return Search4SlavesInternal(out lbSlaveList, LINSerial, out bBusCollisionDetected);
        }

        /// <summary>
        /// The out values are set before the try block, so an early return from a failed init
        /// yields an empty list and no collision.
        /// </summary>
        public static SCommunicationError Search4Slaves(out List<byte> lbSlaveList, ISharedPortWrapperLIN oSerial, out bool bBusCollisionDetected)
        {
            bBusCollisionDetected = false;
            lbSlaveList = new List<byte>();

            var tmpDTR = oSerial.DtrEnable;
            var tmpBaudRate = oSerial.BaudRate;
            var tmpParity = oSerial.Parity;
            var tmpDatabits = oSerial.DataBits;
            var tmpStopBits = oSerial.StopBits;
            var tmpReadTimeout = oSerial.ReadTimeout;
            var tmpWriteTimeout = oSerial.WriteTimeout;
            var tmpActivePortMode = oSerial.ActivePortMode;

            try
            {
                var err = InitSerialInterface(oSerial, TIMEOUT_READ, TIMEOUT_WRITE);

                if (err.IsError)
                {
                    return err;
                }

                return Search4SlavesInternal(out lbSlaveList, oSerial, out bBusCollisionDetected);
            }
            finally
            {

                // The finally block runs on every exit, including an error return or an exception,
                // and puts all eight saved settings back. Restoring ActivePortMode means the next
                // InitSerialInterface repeats the master switch if the port was in another mode
                // before.
                oSerial.DtrEnable = tmpDTR;
                oSerial.BaudRate = tmpBaudRate;
                oSerial.Parity = tmpParity;
                oSerial.DataBits = tmpDatabits;
                oSerial.StopBits = tmpStopBits;
                oSerial.ReadTimeout = tmpReadTimeout;
                oSerial.WriteTimeout = tmpWriteTimeout;
                oSerial.ActivePortMode = tmpActivePortMode;

            }
        }

        /// <summary>
        /// Works in three passes. First it probes node addresses 0 to 7: a collision marks a node
        /// with an invalid address and unassigns that address, and a reply whose first byte, with
        /// bit 7 ignored, is 0x42 and whose second byte echoes the address records that node.
        /// Second it probes address 0xFF, and a collision or a valid echo there also marks an
        /// invalid-address node. Third, if such a node was marked, it enumerates new nodes above
        /// the highest address found and probes the remaining addresses.
        /// </summary>
        private static SCommunicationError Search4SlavesInternal(out List<byte> lbSlaveList, ISharedPortWrapperLIN oSerial, out bool bBusCollisionDetected, bool recursive = false)
        {
            byte[] buffer = new byte[8];
            byte[] aWriteBuffer = new byte[3];
            byte[] PID_WRITE_SEND = PID_BIN_BOOTLOADER_MISADEX_SEND;
            byte[] PID_WRITE_RECEIVE = PID_BIN_BOOTLOADER_MISADEX_RECEIVE;
            bool device_with_invalid_nad_found = false;
            List<byte> lb_found_nads_internal = new List<byte>();
            lbSlaveList = new List<byte>();

            oSerial.ResetBaudRate();    // load last know stable tx baudrate AND calc valid rx baudrate

            for (int i = 0; i < 0x08; i++)
            {
                byte bNAD = (byte)i;

                // build bootloader info command (TL Command)
                aWriteBuffer[0] = 0xC1;
                aWriteBuffer[1] = bNAD;
                aWriteBuffer[2] = 0x00;

                PID_WRITE_SEND = PID_BIN_BOOTLOADER_MISADEX_SEND;
                PID_WRITE_RECEIVE = PID_BIN_BOOTLOADER_MISADEX_RECEIVE;

                oSerial.Write(PID_WRITE_SEND, aWriteBuffer, 0, 3);

                // Read replaces the buffer, so the length check below guards the index accesses on
                // the new array.
                int iRetValue = oSerial.Read(PID_WRITE_RECEIVE, out buffer, 0, 8);

                // A collision is handled even when the read itself failed, since a negative read
                // result is then expected.
                if ((iRetValue >= 0) || (oSerial.BusCollisionDetected == true))
                {
                    if (buffer.Length == 8)
                    {
                        if (oSerial.BusCollisionDetected == true)
                        {
                            device_with_invalid_nad_found = true;
                            // The result is ignored. The node at this address is moved to 0xFE so
                            // that the later enumeration can reassign it.
                            UnassignNode(oSerial, bNAD);
                        }
                        else if (((buffer[0] & 0x7F) == 0x42) && (buffer[1] == bNAD))
                        {
                            lb_found_nads_internal.Add(bNAD);
                        }
                    }
                }
            }
            // Both names now refer to the same list, so nodes added in the third pass also appear
            // in lb_found_nads_internal.
            lbSlaveList = lb_found_nads_internal;

            // build bootloader info command (TL Command)
            aWriteBuffer[0] = 0xC1;
            aWriteBuffer[1] = 0xFF;
            aWriteBuffer[2] = 0x00;

            PID_WRITE_SEND = PID_BIN_BOOTLOADER_MISADEX_SEND;
            PID_WRITE_RECEIVE = PID_BIN_BOOTLOADER_MISADEX_RECEIVE;

            oSerial.Write(PID_WRITE_SEND, aWriteBuffer, 0, 3);

            int iRetValue1 = oSerial.Read(PID_WRITE_RECEIVE, out buffer, 0, 8);

            if ((iRetValue1 >= 0) || (oSerial.BusCollisionDetected == true))
            {
                if (buffer.Length == 8)
                {
                    if (oSerial.BusCollisionDetected == true)
                    {
                        device_with_invalid_nad_found = true;
                    }
                    else if (((buffer[0] & 0x7F) == 0x42) && (buffer[1] == 0xFF))
                    {
                        device_with_invalid_nad_found = true;
                    }
                }
            }

            // Example: if addresses 0 and 2 answered, the highest is 2, so EnumerateNewNodes(2)
            // runs and addresses 3 to 7 are probed. If nothing answered, 0xFF is passed,
            // highest_nad stays 0 and addresses 0 to 7 are probed again.
            if (device_with_invalid_nad_found)
            {
                byte highest_nad = 0x00;

                foreach (byte valid_nad in lb_found_nads_internal)
                {
                    if (highest_nad < valid_nad)
                    {
                        highest_nad = valid_nad;
                    }
                }

                byte highestOccupiedIndex = lb_found_nads_internal.Count > 0 ? highest_nad : (byte)0xFF;
                EnumerateNewNodes(oSerial, highestOccupiedIndex);
                if (lb_found_nads_internal.Count > 0)
                {
                    highest_nad++;
                }

                for (int i = highest_nad; i < 0x08; i++)
                {
                    byte bNAD = (byte)i;

                    // build bootloader info command (TL Command)
                    aWriteBuffer[0] = 0xC1;
                    aWriteBuffer[1] = bNAD;
                    aWriteBuffer[2] = 0x00;

                    PID_WRITE_SEND = PID_BIN_BOOTLOADER_MISADEX_SEND;
                    PID_WRITE_RECEIVE = PID_BIN_BOOTLOADER_MISADEX_RECEIVE;

                    oSerial.Write(PID_WRITE_SEND, aWriteBuffer, 0, 3);

                    int iRetValue = oSerial.Read(PID_WRITE_RECEIVE, out buffer, 0, 8);

                    if ((iRetValue >= 0) || (oSerial.BusCollisionDetected == true))
                    {
                        if (buffer.Length == 8)
                        {
                            if (oSerial.BusCollisionDetected == true)
                            {
                                device_with_invalid_nad_found = true;
                                UnassignNode(oSerial, bNAD);
                            }
                            else if (((buffer[0] & 0x7F) == 0x42) && (buffer[1] == bNAD))
                            {
                                lbSlaveList.Add(bNAD);
                            }
                        }
                    }
                }
            }
            // Reflects the port state after the last probe. The result is NO_ERROR with the node
            // count when the list is not empty, and NODE_NOT_FOUND otherwise, even if a collision
            // occurred.
            bBusCollisionDetected = oSerial.BusCollisionDetected;

            if (lbSlaveList.Count > 0)
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR, lbSlaveList.Count);
            }

            return new SCommunicationError(ECommunicationError.NODE_NOT_FOUND);
        }
        #endregion

        #region Transfer Raw Data

        /// <summary>
        /// Reduces the result to its affected-count value so the method fits dWriteDelegate and can
        /// be passed to TransferRawDataShared.
        /// </summary>
        private int WriteInt(byte[] address, byte[] buffer, int offset, int count)
        {
            return Write(LINSerial, address, buffer, offset, count).AffectedDataBytesOrElements;
        }

        private SCommunicationError Write(byte[] address, byte[] buffer, int offset, int count)
        {
            return Write(LINSerial, address, buffer, offset, count);
        }

        /// <summary>
        /// In multicast mode the container receives only this device and the buffer slice; oSerial
        /// and the address are not used. In unicast mode a negative port result becomes IO_ERROR
        /// carrying that code.
        /// </summary>
        private SCommunicationError Write(IPortWrapper oSerial, byte[] address, byte[] buffer, int offset, int count)
        {
            if (Container != null)
            {
                return this.Container.Write(
                    this,
                    buffer,
                    offset,
                    count);
            }
            else
            {
                int iRet = oSerial.Write(address, buffer, offset, count);

                if (iRet >= 0)
                {
                    return new SCommunicationError(
                        ECommunicationError.NO_ERROR,
                        iRet);
                }
                else
                {
                    return new SCommunicationError(
                        ECommunicationError.IO_ERROR,
                        iRet);
                }
            }
        }

        /// <summary>
        /// The read counterpart of WriteInt, shaped to fit dReadDelegate.
        /// </summary>
        private int ReadInt(byte[] address, out byte[] buffer, int offset, int count)
        {
            return Read(LINSerial, address, out buffer, offset, count).AffectedDataBytesOrElements;
        }

        private SCommunicationError Read(byte[] address, out byte[] buffer, int offset, int count)
        {
            return Read(LINSerial, address, out buffer, offset, count);
        }

        /// <summary>
        /// Routed the same way as Write. A negative port result becomes UNEXPECTED_RESPONSE instead
        /// of IO_ERROR.
        /// </summary>
        private SCommunicationError Read(IPortWrapper oSerial, byte[] address, out byte[] buffer, int offset, int count)
        {
            if (Container != null)
            {
                return this.Container.Read(
                    this,
                    out buffer,
                    offset,
                    count);
            }
            else
            {
                int iRet = oSerial.Read(
                address,
                out buffer,
                offset,
                count);

                if (iRet >= 0)
                {
                    return new SCommunicationError(ECommunicationError.NO_ERROR, iRet);
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.UNEXPECTED_RESPONSE, iRet);
                }
            }
        }
		#endregion

		
		/// <summary>
		/// Reconnecting amounts to a single IsOnline probe: NO_ERROR with 0 when the node answers,
		/// INVALID_COMMAND when it does not.
		/// </summary>
		public SCommunicationError UnicastReconnect()
		{
			int iRet = 0;
			ShowAndLogDebugMessage($"   > MulticastStateChange: UnicastReconnect()", EDebugLevel.INFORMATION);

			iRet = this.IsOnline() ? 0 : -1;

			if (iRet < 0)
			{
				return new SCommunicationError(ECommunicationError.INVALID_COMMAND);
			}

			return new SCommunicationError(ECommunicationError.NO_ERROR, iRet);
		}

		/// <summary>
		/// Builds one bit per device from the first byte of its multicast receive address minus
		/// C_PPP_RESPONSE, then sends C1, mask, 03 once and reads one reply per device in list
		/// order. The first failed read or bad reply ends the method. An empty list sends mask 0,
		/// reads nothing and returns NO_ERROR.
		/// </summary>
		public SCommunicationError MulticastConnect(List<IMulticastBLDevice> lstBootloader)
		{
			ShowAndLogDebugMessage($"   > MulticastStateChange: MulticastConnectAll()", EDebugLevel.INFORMATION);
            SCommunicationError oError;
			byte[] aWriteBuffer = new byte[3];
			byte[] aReadBuffer = new byte[8];

			byte toSend = 0x00;
			foreach (var ppp in lstBootloader)
			{
				try
				{
					if (ppp.ReceiveAddressPPPMulticast != null && ppp.ReceiveAddressPPPMulticast.Length > 0)
					{
						// Example: a device whose receive address starts at C_PPP_RESPONSE + 3
						// sets bit 3, adding 0x08 to the mask.
						toSend |= (byte)((1 << (ppp.ReceiveAddressPPPMulticast[0] - UnknownXCPOnLINControlbox.C_PPP_RESPONSE)));
					}
					else
					{
						ShowAndLogDebugMessage($"Missing PPP address info", EDebugLevel.ERROR);
					}
				}
				catch (System.OverflowException e)
				{
					return new SCommunicationError(
						ECommunicationError.BUS_ERROR,
						e);
				}
			}

			aWriteBuffer[0] = 0xC1;
			aWriteBuffer[1] = toSend;
			aWriteBuffer[2] = 0x03;

			// Goes through Write, so when this device already has a Container the container sends
			// the frame.
			oError = Write(PID_BIN_BOOTLOADER_MISADEX_SEND, aWriteBuffer, 0, 3);
			if (oError.IsError)
			{
				return oError;
			}

			foreach (IMulticastBLDevice ppp in lstBootloader)
			{
				oError = Read(ppp.ReceiveAddressPPPMulticast, out aReadBuffer, 0, 8);
				if (oError.IsError)
				{
					return oError;
				}

				// Bit 7 of the first byte is ignored, so both 0x42 and 0xC2 count as a valid
				// reply.
				if ((aReadBuffer[0] & 0x7F) != 0x42)
				{
					return new SCommunicationError(ECommunicationError.CHECKSUM);
				}

				if (aReadBuffer.Length < 8)
				{
					return new SCommunicationError(ECommunicationError.INCOMPLETE_PACKET);
				}
			}

			if (oError.IsError)
			{
				return new SCommunicationError(
					ECommunicationError.IO_ERROR,
					oError);
			}
			return new SCommunicationError(
			   ECommunicationError.NO_ERROR,
			   oError);
		}

		/// <summary>
		/// Only logs. It sends nothing and returns a default-constructed SCommunicationError.
		/// </summary>
		public SCommunicationError MulticastDisconnect(List<IMulticastBLDevice> lstBootloader)
		{
			SCommunicationError oError = new SCommunicationError();
			ShowAndLogDebugMessage($"   > MulticastStateChange: MulticastDisconnectAll()", EDebugLevel.INFORMATION);
            return oError;
		}
		#region Transfer Datapackage calls

		/// <summary>
		/// Binds ReadInt and WriteInt, so instance transfers follow the Container routing in Read
		/// and Write.
		/// </summary>
		internal override SCommunicationError TransferRawData(byte[] aDataToWrite, int iBytesToWrite,
			out byte[] aDataToRead, int iBytesToRead)
		{
			dReadDelegate readDelegate = ReadInt;
			dWriteDelegate writeDelegate = WriteInt;

			return TransferRawDataShared(readDelegate, writeDelegate, aDataToWrite, iBytesToWrite, out aDataToRead, iBytesToRead);
		}

		/// <summary>
		/// Binds the port's own Read and Write, so these transfers bypass any Container. This is
		/// the form the static node-management methods use.
		/// </summary>
		internal static SCommunicationError TransferRawDataShared(ISharedPortWrapperLIN oLINSerial, byte[] aDataToWrite,
			int iBytesToWrite,
			out byte[] aDataToRead, int iBytesToRead)
		{
			dReadDelegate readDelegate = oLINSerial.Read;
			dWriteDelegate writeDelegate = oLINSerial.Write;

			return TransferRawDataShared(readDelegate, writeDelegate, aDataToWrite, iBytesToWrite, out aDataToRead, iBytesToRead);
		}

		/// <summary>
		/// Writes 1 to 8 bytes to the send frame ID and, when iBytesToRead is not 0, reads up to 8
		/// bytes from the receive frame ID. Any other count gives INVALID_PARAMETER before the bus
		/// is touched. On success the count carried is the last port result: the read count, or the
		/// write count for write-only calls.
		/// </summary>
		private static SCommunicationError TransferRawDataShared(dReadDelegate readDelegate,
			dWriteDelegate writeDelegate, byte[] aDataToWrite,
			int iBytesToWrite,
			out byte[] aDataToRead, int iBytesToRead)
		{
			SCommunicationError oError;
			// Allocated before validation, so on any error return the caller still gets a
			// zero-filled array of the requested length unless a read replaced it.
			aDataToRead = new byte[iBytesToRead];
			int iRet = 0;
			byte[] PID_WRITE_SEND, PID_WRITE_RECEIVE;

			PID_WRITE_SEND = PID_BIN_BOOTLOADER_MISADEX_SEND;
			PID_WRITE_RECEIVE = PID_BIN_BOOTLOADER_MISADEX_RECEIVE;

			if ((iBytesToWrite < 1) || (iBytesToWrite > 8))
			{
				oError = new SCommunicationError(
					ECommunicationError.INVALID_PARAMETER);
				return oError;
			}

			if (iBytesToRead > 8)
			{
				oError = new SCommunicationError(
					ECommunicationError.INVALID_PARAMETER);
				return oError;
			}

			try
			{
				iRet = writeDelegate(
					PID_WRITE_SEND,
					aDataToWrite,
					0,
					iBytesToWrite);

				if (iRet < 0)
				{
					oError = new SCommunicationError(
						ECommunicationError.IO_ERROR,
						iRet);
					return oError;
				}

				if (iBytesToRead != 0)
				{
					// try read data
					iRet = readDelegate(
						PID_WRITE_RECEIVE,
						out aDataToRead,
						0,
						iBytesToRead);

					if (iRet < 0)
					{
						oError = new SCommunicationError(
							ECommunicationError.UNEXPECTED_RESPONSE,
							iRet);
						return oError;
					}
				}
			}
			catch (Exception e)
			{
				return new SCommunicationError(
					ECommunicationError.BUS_ERROR,
					e);
			}

			return new SCommunicationError(
				ECommunicationError.NO_ERROR,
				iRet);
		}
		#endregion

		#region Multicast vs. Unicast
		/// <summary>
		/// Only a unicast device or the multicast master sends the timeout. Without
		/// bResetAfterTimeoutDone it always sends. With the flag set it sends again only once 90%
		/// of the previous period has passed, e.g. for 10 s the next send is allowed after 9 s.
		/// </summary>
		protected override void SetLINCommunicationTimeout(byte iTimeInSeconds, bool bResetAfterTimeoutDone = false)
        {
			// Parsed as '!Active || (Active && IsMaster)'. The Container is only touched when
			// multicast is active.
			if (!this.MulticastActive || this.MulticastActive && this.Container.IsMasterDevice(this))
			{
				if (!bResetAfterTimeoutDone)
				{
					LINSerial.SetCommunicationTimeout(iTimeInSeconds);
					this.dtSetComTimeout = DateTime.Now.AddSeconds(iTimeInSeconds * 0.9);
					return;
				}
				else
 				{
					if (DateTime.Now > this.dtSetComTimeout)
					{
						LINSerial.SetCommunicationTimeout(iTimeInSeconds);
						this.dtSetComTimeout = DateTime.Now.AddSeconds(iTimeInSeconds * 0.9);
					}
				}
			}
		}

		/// <summary>
		/// Lowers the requested maximum to what the port supports. The minimum is left untouched.
		/// </summary>
		protected override void CheckBaurateOfPortWrappper(ref int iMaxBaudRate, ref int iMinBaudRate)
		{
			if (iMaxBaudRate > LINSerial.MaxAvailableBaudRate)
			{
				iMaxBaudRate = LINSerial.MaxAvailableBaudRate;
			}
		}

		/// <summary>
		/// Derives the bus timeouts from the time per bit, with 10 bit times per byte and a margin
		/// of 1.2 plus 1. The short value covers 12 bytes; the long value covers block size plus 8
		/// bytes. A break of 13 bits and a sync of 1 bit are added to both.
		/// </summary>
		protected override void RecalcTimeoutForTranferData(int iFlashBlockSize, bool bLastRunWasRead, int iMinTime)
		{
			double iCalcSendMessageTime = 0;
			uint iTimeWriteByte = 0;
			uint iBreak = 0;
			uint iSync = 0;
			int iReadTime = 0;
			int iWriteTime = 0;

			iCalcSendMessageTime = 1000 / (double)this.Serial.BaudRate;

			// Example at 20000 baud with a 128-byte block: a bit takes 0.05, the short value is
			// round(8.2) = 8, the long value is round(82.6) = 83, break round(0.65) = 1 and sync
			// round(0.05) = 0. That gives read 9 and write 84.
			iTimeWriteByte = (uint)Math.Round(iCalcSendMessageTime * 10 * 12 * 1.2 + 1);
			uint iTimeWriteLongMessage = (uint)Math.Round(iCalcSendMessageTime * 10 * (iFlashBlockSize + 5 + 3) * 1.2 + 1);

			iBreak = (uint)Math.Round(13 * iCalcSendMessageTime);
			iSync = (uint)Math.Round(1 * iCalcSendMessageTime);

			iReadTime = (int)(iTimeWriteByte + iBreak + iSync);
			iWriteTime = (int)(iTimeWriteLongMessage + iBreak + iSync);

			// The same block time without the 1.2 margin, which is round(68) + 1 + 0 = 69 in the
			// example above. Adding iMinTime 20 gives 89, which is more than 84, so the write
			// value is raised to 89.
			uint worstCaseTIme = (uint)Math.Round(iCalcSendMessageTime * 10 * (iFlashBlockSize + 5 + 3)) + iBreak + iSync;

			if (iWriteTime < worstCaseTIme + iMinTime)
			{
				iWriteTime = (int)(worstCaseTIme + iMinTime);
			}

			// After a read run the port's read timeout gets the long value and its write timeout
			// the short one. Otherwise both get the long value. The instance fields are kept in
			// step so that InitSerialInterface() reuses them.
			if (bLastRunWasRead)
			{
				this.ShowAndLogDebugMessage("Set Timeout for LastRunWasRead=true -> Write: " + iReadTime.ToString() + " - Read: " + iWriteTime.ToString(), EDebugLevel.INFORMATION);
				LINSerial.ReadTimeout = iWriteTime;
				LINSerial.WriteTimeout = iReadTime;
				this.iTimeoutWrite = iReadTime;
				this.iTimeoutRead = iWriteTime;
			}
			else
			{
				this.ShowAndLogDebugMessage("Set Timeout for LastRunWasRead=false -> Write: " + iWriteTime.ToString() + " - Read: " + iWriteTime.ToString() + " (R:" + iReadTime.ToString() + ")", EDebugLevel.INFORMATION);
				LINSerial.ReadTimeout = iWriteTime;
				LINSerial.WriteTimeout = iWriteTime;
				this.iTimeoutWrite = iWriteTime;
				this.iTimeoutRead = iWriteTime;
			}
		}

		/// <summary>
		/// Clearing, when requested, happens before the baud reset.
		/// </summary>
		protected override void ResetPortWrapperBaudRate(bool bClearBuffers)
		{
			if (bClearBuffers)
			{
				LINSerial.ClearBuffers();
			}
			LINSerial.ResetBaudRate();
		}

		/// <summary>
		/// Sends the whole buffer as one write and then optionally reads a reply. With a positive
		/// iBreakTime, a unicast device or the multicast master calls ForceInstantSend before the
		/// write and sleeps for that time after it. A read counts as success only when it returns
		/// more than 0 bytes, while a write result of 0 is accepted.
		/// </summary>
		internal override SCommunicationError TransferFlashPackage115KB133Byte(byte[] aWriteBuffer,
			int iBytesToWrite, out byte[] aReadBuffer, int iBytesToRead, bool bEncrypted, int iBreakTime = -1)
		{
			int iRet = 0;

			aReadBuffer = new byte[iBytesToRead];

			if ((aWriteBuffer == null) || (aWriteBuffer.Length == 0))
			{
				return new SCommunicationError(ECommunicationError.INVALID_ARGUMENT);
			}

			try
			{
				if (iBreakTime > 0)
				{
					if (!this.MulticastActive || this.MulticastActive && this.Container.IsMasterDevice(this))
					{
						//nur bei 115kb-block ohne erwartete Antwort!!
						((ISharedPortWrapperLIN)SerialPort).ForceInstantSend();
					}
				}

				// WriteInt follows the Container routing, so in multicast mode the container
				// decides what goes on the bus.
				iRet = WriteInt(PID_BIN_BOOTLOADER_MISADEX_SEND, aWriteBuffer, 0, iBytesToWrite);

				if (iRet >= 0)
				{
					if (iBreakTime > 0)
					{
						if (!this.MulticastActive || this.MulticastActive && this.Container.IsMasterDevice(this))
						{
							Thread.Sleep(iBreakTime);
						}
					}

					// A request with no reply expected ends successfully right after the write and
					// the optional pause.
					if (iBytesToRead < 1)
					{
						return new SCommunicationError(ECommunicationError.NO_ERROR);
					}

					iRet = ReadInt(PID_BIN_BOOTLOADER_MISADEX_RECEIVE, out aReadBuffer, 0, iBytesToRead);

					if (iRet > 0)
					{
						return new SCommunicationError(
							ECommunicationError.NO_ERROR,
							iRet);
					}
					else
					{
						ShowAndLogDebugMessage("Block read failed: " + iRet.ToString(), EDebugLevel.ERROR);
						return new SCommunicationError(
							ECommunicationError.UNEXPECTED_RESPONSE);
					}
				}
				else
				{
					ShowAndLogDebugMessage("Block send failed: " + iRet.ToString(), EDebugLevel.ERROR);
					return new SCommunicationError(ECommunicationError.IO_ERROR);
				}
			}
			catch (Exception e)
			{
				return new SCommunicationError(
					ECommunicationError.BUS_ERROR,
					e);
			}
		}

		/// <summary>
		/// Cuts the data into 7-byte chunks, each sent in an 8-byte frame that begins with 0xB2.
		/// For example, 20 bytes give ceil(20/7) = 3 frames carrying 7, 7 and 6 bytes. After an
		/// optional wait it reads a reply: 0x06 is logged as ACK and leads to NO_ERROR, 0x15 gives
		/// WRITE_ERROR, and any other byte gives UNDEFINED_RESPONSE_CODE.
		/// </summary>
		internal override SCommunicationError TransferFlashPackages20KB8Bytes(byte[] aWriteBuffer,
			int iBytesToWrite, out byte[] aReadBuffer, int iBytesToRead, bool bEncrypted, int iBreakTime = -1)
		{
			int iRet = 0;

			aReadBuffer = new byte[iBytesToRead];
			byte[] aWrite = new byte[8];

			if ((aWriteBuffer == null) || (aWriteBuffer.Length == 0))
			{
				return new SCommunicationError(
					ECommunicationError.INVALID_ARGUMENT);
			}

			try
			{
				// A count of 0 gives no frames. iRet then stays 0, and the method goes on to the
				// wait and the read.
				var iPackages = (int)Math.Ceiling((iBytesToWrite) / 7.0);

				for (int i = 0; i < iPackages; i++)
				{
					int iCount = 7;
					if (i == iPackages - 1)
					{
						iCount = iBytesToWrite - (iPackages - 1) * 7;
						// The last frame gets a fresh zero array, so bytes left over from the
						// previous chunk do not trail a short final chunk. Earlier frames reuse
						// the array, but all seven payload bytes are overwritten each time.
						aWrite = new byte[8];
					}

					aWrite[0] = 0xB2;
					Array.Copy(aWriteBuffer, 7 * i, aWrite, 1, iCount);

					if (i == iPackages - 1)
					{
						// force send buffer
						if (iBreakTime > 0)
						{
							//nur bei 20kb-block ohne erwartete Antwort!!
							LINSerial.ForceInstantSend();
						}
					}

					// The loop continues whatever a write returns, so the test below sees only the
					// result of the final frame.
					iRet = WriteInt(PID_BIN_BOOTLOADER_MISADEX_SEND, aWrite, 0, aWrite.Length);
				}

				if (iRet >= 0)
				{
					// wait for device to erase flash with 20KB
					if (iBreakTime < 1)
					{
						// When the caller gives no break time, this port type gets a fixed 120 ms
						// wait. Other port types get no wait.
						if (this.SerialPort.PortType == EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER)
						{
							iBreakTime = 120;
						}
					}

					if (iBreakTime > 0)
					{
						Thread.Sleep(iBreakTime);
					}

					// check if device is sending correct response
					// for sending correct data package
					if (iBytesToRead < 1)
					{
						return new SCommunicationError(ECommunicationError.NO_ERROR);
					}

					iRet = ReadInt(PID_BIN_BOOTLOADER_MISADEX_RECEIVE, out aReadBuffer, 0, iBytesToRead);

					if (iRet > 0)
					{
						// ACK falls through the branches to the final NO_ERROR return.
						if (aReadBuffer[0] == 0x06)
						{
							ShowAndLogDebugMessage("Block send ACK", EDebugLevel.VERBOSE);
						}
						else if (aReadBuffer[0] == 0x15)
						{
							ShowAndLogDebugMessage("Block send NAK", EDebugLevel.ERROR);
							return new SCommunicationError(
								ECommunicationError.WRITE_ERROR);
						}
						else
						{
							ShowAndLogDebugMessage("Block message contains no cmd: " + aReadBuffer[0].ToString("X2"), EDebugLevel.ERROR);
							return new SCommunicationError(
								ECommunicationError.UNDEFINED_RESPONSE_CODE);
						}
					}
					else
					{
						ShowAndLogDebugMessage("Block read failed: " + iRet.ToString(), EDebugLevel.ERROR);
						return new SCommunicationError(
							ECommunicationError.UNEXPECTED_RESPONSE);
					}
				}
				else
				{
					ShowAndLogDebugMessage("Block send failed: " + iRet.ToString(), EDebugLevel.ERROR);
					return new SCommunicationError(ECommunicationError.IO_ERROR);
				}
			}
			catch (Exception e)
			{
				return new SCommunicationError(
					ECommunicationError.BUS_ERROR,
					e);
			}
			return new SCommunicationError(ECommunicationError.NO_ERROR);
		}

		/// <summary>
		/// Frames the data like the unsigned variant, with first, middle and last markers as
		/// described inside. It adds no ForceInstantSend and no default wait. For 20 bytes the
		/// frames are B3 with 7 bytes, B2 with 7 bytes, and B4 with 6 bytes plus one zero. A
		/// single-frame transfer takes the i == 0 branch, so it is sent as B3 with no B4 frame.
		/// </summary>
		internal override SCommunicationError TransferFlashPackages20KB8BytesPackagesSigned(byte[] aWriteBuffer,
			int iBytesToWrite, out byte[] aReadBuffer, int iBytesToRead, bool bEncrypted, int iBreakTime = -1)
		{
			int iRet = 0;

			aReadBuffer = new byte[iBytesToRead];
			byte[] aWrite = new byte[8];

			// The frame count is rounded up, and a short last frame is padded with zeros.
			// The first frame is marked 0xB3, the last 0xB4 and the ones between 0xB2.
			int iCount = (int)Math.Ceiling((iBytesToWrite) / 7.0);

			if ((aWriteBuffer == null) || (aWriteBuffer.Length == 0))
			{
				return new SCommunicationError(
					ECommunicationError.INVALID_ARGUMENT);
			}

			try
			{
				for (int i = 0; i <= iCount - 1; i++)
				{
					if (i == 0)
						aWrite[0] = 0xB3;
					else if (i == (iCount - 1))
						aWrite[0] = 0xB4;
					else if (i > 0 && i < (iCount - 1))
						aWrite[0] = 0xB2;

					// Clearing before each copy provides the zero padding. Math.Min cuts the final
					// chunk to the bytes that remain.
					Array.Clear(aWrite, 1, 7);
					Array.Copy(aWriteBuffer, 7 * i, aWrite, 1, Math.Min(7, iBytesToWrite - 7 * i));

					iRet = WriteInt(PID_BIN_BOOTLOADER_MISADEX_SEND, aWrite, 0, aWrite.Length);
				}

				// As in the unsigned variant, only the final frame's write result decides this
				// branch.
				if (iRet >= 0)
				{
					// wait for device to erase flash with 20KB
					if (iBreakTime > 0)
					{
						Thread.Sleep(iBreakTime);
					}

					// check if device is sending correct response
					// for sending correct data package
					if (iBytesToRead < 1)
					{
						return new SCommunicationError(ECommunicationError.NO_ERROR);
					}

					iRet = ReadInt(PID_BIN_BOOTLOADER_MISADEX_RECEIVE, out aReadBuffer, 0, iBytesToRead);

					if (iRet > 0)
					{
						if (aReadBuffer[0] == 0x06)
						{
							ShowAndLogDebugMessage("Block send ACK", EDebugLevel.VERBOSE);
						}
						else if (aReadBuffer[0] == 0x15)
						{
							ShowAndLogDebugMessage("Block send NAK", EDebugLevel.ERROR);
							return new SCommunicationError(
								ECommunicationError.WRITE_ERROR);
						}
						else
						{
							ShowAndLogDebugMessage("Block message contains no cmd: " + aReadBuffer[0].ToString("X2"), EDebugLevel.ERROR);
							return new SCommunicationError(
								ECommunicationError.UNDEFINED_RESPONSE_CODE);
						}
					}
					else
					{
						ShowAndLogDebugMessage("Block read failed: " + iRet.ToString(), EDebugLevel.ERROR);
						return new SCommunicationError(
							ECommunicationError.UNEXPECTED_RESPONSE);
					}
				}
				else
				{
					ShowAndLogDebugMessage("Block send failed: " + iRet.ToString(), EDebugLevel.ERROR);
					return new SCommunicationError(ECommunicationError.IO_ERROR);
				}
			}
			catch (Exception e)
			{
				return new SCommunicationError(
					ECommunicationError.BUS_ERROR,
					e);
			}
			return new SCommunicationError(ECommunicationError.NO_ERROR);
		}
		#endregion
		#region Connection and Misc

		/// <summary>
		/// Probes this device's own node address through the port directly, bypassing any
		/// Container.
		/// </summary>
		protected override bool IsOnline()
        {
            return IsOnline(LINSerial, NodeAddress);
        }

        /// <summary>
        /// Reinitializes the port to the default timeouts and bootloader mode before probing, and
        /// reports false if that fails.
        /// </summary>
        private static bool IsAlive(ISharedPortWrapperLIN oLINSerial, byte iNodeAddress)
        {
            SCommunicationError oError;
            byte[] oReadData = new byte[8];

            // init serial interface
            oError = InitSerialInterface(oLINSerial, TIMEOUT_READ, TIMEOUT_WRITE);

            if (oError.IsError)
            {
                return false;
            }

            return IsOnline(oLINSerial, iNodeAddress);
        }

        /// <summary>
        /// Sends C1, address, 00. The node counts as online only when the exchange succeeds and the
        /// first reply byte, with bit 7 ignored, is 0x42.
        /// </summary>
        public static bool IsOnline(ISharedPortWrapperLIN oLINSerial, byte iNodeAddress)
        {
            SCommunicationError oError;
            byte[] oWriteData = new byte[3];
            byte[] oReadData = new byte[8];

            // get bl info
            oWriteData[0] = 0xC1;
            oWriteData[1] = iNodeAddress;
            oWriteData[2] = 0x00;

            oError = TransferRawDataShared(oLINSerial, oWriteData, 3, out oReadData, 8);

            if (oError.IsError)
            {
                return false;
            }

            if ((oReadData[0] & 0x7F) != 0x42)
            {
                return false;
            }

            if (oReadData.Length < 8)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Sends two queries, subcommands 00 and 01, to the same address before checking either
        /// reply. The first reply must start with 0x42, bit 7 ignored. The second reply's first
        /// byte, minus 0x42, selects how byte 7 maps to EProductLine. Any failure leaves
        /// enProductLine as UNKNOWN, except in case 1 or 2 where the value is assigned directly
        /// from the reply.
        /// </summary>
        public static SCommunicationError GetProductLine(ISharedPortWrapperLIN oLINPort, byte bNodeAddress, out EProductLine enProductLine)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] oBlinfoWriteData = new byte[3];
            byte[] oBlinfoReadData = new byte[8];
            byte[] oBosInfoReadData = new byte[8];

            enProductLine = EProductLine.UNKNOWN;

            // get bl info
            oBlinfoWriteData[0] = 0xC1;
            oBlinfoWriteData[1] = bNodeAddress;
            oBlinfoWriteData[2] = 0x00;

            oError = TransferRawDataShared(oLINPort, oBlinfoWriteData, 3, out oBlinfoReadData, 8);

            if (oError.IsError)
            {
                return oError;
            }

            // get os info
            oBlinfoWriteData[0] = 0xC1;
            oBlinfoWriteData[1] = bNodeAddress;
            oBlinfoWriteData[2] = 0x01;

            oError = TransferRawDataShared(oLINPort, oBlinfoWriteData, 3, out oBosInfoReadData, 8);

            if (oError.IsError)
            {
                return oError;
            }

            if ((oBlinfoReadData[0] & 0x7F) != 0x42)
            {
                // wrong response
                return new SCommunicationError(ECommunicationError.WRITE_ERROR);
            }

            if (oBlinfoReadData.Length < 8)
            {
                // wrong response
                return new SCommunicationError(ECommunicationError.INCOMPLETE_PACKET);
            }

            // 0xBD is above 0x42, so the check below would not reject it; it is excluded
            // separately.
            if (oBosInfoReadData[0] == 0xBD)
            {
                // wrong response
                return new SCommunicationError(ECommunicationError.WRITE_ERROR);
            }

            if (oBosInfoReadData[0] < 0x42)
            {
                // wrong response
                return new SCommunicationError(ECommunicationError.WRITE_ERROR);
            }

            if (oBosInfoReadData.Length < 6)
            {
                // wrong response
                return new SCommunicationError(ECommunicationError.INCOMPLETE_PACKET);
            }

            // we now know:
            // device with correct unique id has answered AND is in bootloader mode
            // now gain all system information
            try
            {
                // Example: a first byte of 0x44 gives 2. With byte 7 equal to 0x3A the low nibble
                // gives product line value 0x0A. Values above 0x44 give WRONG_DEVICE.
                var oDevTypeInfo = oBosInfoReadData[0] - 0x42;   // Head nr

                switch (oDevTypeInfo)
                {
                    case 0:
                        enProductLine = EProductLine.OFFICE;
                        break;

                    case 1:
                        // An enum cast does not check range, so any byte value becomes an
                        // EProductLine value.
                        enProductLine = (EProductLine)oBosInfoReadData[7];
                        break;

                    case 2:
                        enProductLine = (EProductLine)((oBosInfoReadData[7] & 0xF));
                        break;

                    default:
                        return new SCommunicationError(ECommunicationError.WRONG_DEVICE);
                }
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessageStatic(
                    $"{nameof(GetProductLine)}()",
                    EDebugLevel.CRITICAL,
                    oLINPort,
                    e);

                return new SCommunicationError(
                    ECommunicationError.BUS_ERROR,
                    e);
            }

            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// delegate definition
        /// </summary>
        private delegate int dReadDelegate(byte[] address, out byte[] buffer, int offset, int count);
        /// <summary>
        /// Both delegates match the port wrapper's Read and Write, so TransferRawDataShared can
        /// bind either the port methods or ReadInt and WriteInt.
        /// </summary>
        private delegate int dWriteDelegate(byte[] address, byte[] buffer, int offset, int count);

        /// <summary>
        /// The send and receive frame IDs used by every transfer in this class.
        /// MultiCastSendAddress returns the same send array.
        /// </summary>
        internal static byte[] PID_BIN_BOOTLOADER_MISADEX_SEND = new byte[] { 0x0A };
        internal static byte[] PID_BIN_BOOTLOADER_MISADEX_RECEIVE = new byte[] { 0x0B };

        /// <summary>
        /// In multicast mode the connect command becomes C1, the container's connection mask, 03,
        /// the same layout MulticastConnect sends. In unicast mode the base command is used.
        /// </summary>
        protected override byte[] GetConnectionCommand(byte bNodeAddress)
        {
            if (Container == null)
            {
                return base.GetConnectionCommand(bNodeAddress);
            }
            else
            {
                return new byte[] { 0xC1, Container.GetConnectionMask(), 0x03 };
            }
        }

        public override bool CheckMultiCastResponse(Dictionary<IMulticastBLDevice, List<byte>> dicResponse, out List<byte> lstWorstRespone)
        {
            return base.CheckMultiCastResponse(dicResponse, out lstWorstRespone);
        }

        /// <summary>
        /// Calls ForceInstantSend, then writes the single byte C2 to frame ID 0x0A through
        /// WriteInt, which follows the Container routing, and ignores the write result. A unicast
        /// device or the multicast master then waits 150 ms.
        /// </summary>
        protected override void StartAppInternal()
        {
            LINSerial.ForceInstantSend();
            WriteInt(new byte[] { 0x0A }, new byte[] { 0xC2 }, 0, 1);
            if (!this.MulticastActive || this.MulticastActive && this.Container.IsMasterDevice(this))
            {
                Thread.Sleep(150);
            }
        }
        #endregion

    }
}
