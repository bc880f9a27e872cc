/*
 * Groups several multicast-capable control boxes so that one request is written once to a shared
 * multicast address and each box's reply is then read back on its own. The constructor filters the
 * devices, treats the first one left as master, opens the multicast link through it and marks each
 * device as owned by this container. When the master calls SendTransferRawPacket, it does the
 * write and all the reads, then stores one result per device in a per-device queue. Other devices'
 * calls only peek at their own queue, and GetResultTransferRawPacket then removes the entry.
 * DisconnectContainer or Dispose closes the link and releases the devices.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.LIN;

namespace GarroVik.Communication.Base.CB
{
    /// <summary>
    /// Base Class for Multicast Containers
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public abstract class MulticastCBContainerBase : IDisposable
    {
        #region Variables

        /// <summary>
        /// Tag passed as the source name on every log line written by the debug helpers below.
        /// </summary>
        private static string C_DEBUG_NAME = "MULTICASTCONTAINER";

        /// <summary>
        /// Filtered devices; index 0 is the master that writes and reads for all. Stays null when
        /// the constructor leaves early on an empty list, which is why the methods below check it
        /// for null.
        /// </summary>
        protected List<IMulticastCBDevice> allDevices;

        /// <summary>
        /// Set by Dispose(bool) so a second Dispose does not disconnect again.
        /// </summary>
        private bool disposedValue;

        /// <summary>
        /// True only after the constructor got past the device-count checks; DisconnectContainer
        /// sets it back to false.
        /// </summary>
        private bool bMulticastActive;

        private bool bReadDynamicID;

        /// <summary>
        /// dictionary containing a queue for every device -> each device gets its response only,
        /// also on transparent read/write
        /// </summary>
        private Dictionary<IMulticastCBDevice, QueueInternal<(IMulticastCBDevice objDevice, SCommunicationError objCommError, byte[] aReceivedPacket, SPacketInfo objPacketInfos)>> dictQueue;
        #endregion Variables

        #region Debug/Trace
        /// <summary>
        /// Instance shortcut without a port. Caller file, member and line are passed on explicitly,
        /// so the log names the real caller rather than this helper.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            MulticastCBContainerBase.ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, GarroVik.Communication.Wrapper.Interfaces.IPortIdentifier port, Exception e = null , [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the finished string in a Lazy so both overloads end in the same call.
            MulticastCBContainerBase.ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, GarroVik.Communication.Wrapper.Interfaces.IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The name and thread id are handed over as Lazy values, so they are only built if the
            // logger asks for them.
            Communication.ShowAndLogDebugMessage(
                new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(()=>Communication.GetThreadID()),
                s, iDebugLevel, port, e, filePath, memberName,
                callingLineNum);
        }

        #endregion Debug/Trace

        #region Properties
        /// <summary>
        /// Devices handled by the container.
        /// </summary>
        public List<IMulticastCBDevice> DeviceList
        {
            get
            {
                // Returns the container's own list, so changes made by callers alter the devices
                // the container works on. While no list exists, a new empty list is returned
                // instead.
                if (allDevices == null)
                    return new List<IMulticastCBDevice>();
                return allDevices;
            }
        }

        /// <summary>
        /// Multicast functionality active.
        /// </summary>
        public bool MulticastActive
        {
            // Stays false when fewer than two usable devices remain or the connect failed.
            get { return bMulticastActive; }
        }

        internal bool ReadDynamicID
        {
            // The getter is private and the setter internal, so other code in the assembly can set
            // the flag but only this class can read it.
            private get { return bReadDynamicID; }
            set { bReadDynamicID = value; }
        }
        #endregion Properties

        #region Ctor
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="devices">List of devices. Must consist of desired classtype objects.</param>
        /// <param name="typeFilterList">Type of desired objects inside devices-list to consider for Multicast</param>
        public MulticastCBContainerBase(Type typeFilterList, List<ControlBox> devices) : this((from o in devices
            where (o.GetType().IsSubclassOf(typeFilterList) & typeof(IMulticastCBDevice).IsAssignableFrom(o.GetType()))
            select o).Cast<IMulticastCBDevice>().ToList())
        {
            // Reached after the filtered list went through the main constructor. The filter keeps
            // only objects whose runtime type strictly derives from typeFilterList (the type
            // itself fails IsSubclassOf) and that implement IMulticastCBDevice.
            ;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="devices">List of devices. Must be "Multicast-ready CB" or based classtype objects. Non conform types will be removed.</param>
        public MulticastCBContainerBase(List<ControlBox> devices) : this(devices.OfType<IMulticastCBDevice>().ToList())
        {
            // Reached after the main constructor; OfType drops every entry that does not implement
            // IMulticastCBDevice.
            ;
        }

        /// <summary>
        /// Once your device-usage is finished, please don't forget to explictly call the Dispose-Method ("Dispose()").
        /// Otherwise the resources will not be free up.
        /// </summary>
        /// <param name="devices">List of devices. Must consist of desired classtype objects.</param>
        public MulticastCBContainerBase(List<IMulticastCBDevice> devices)
        {
            // An empty list sets IS_EMPTY and leaves allDevices null, so the container stays
            // inactive and no queue is built.
            if (devices?.Count <= 0)
            {
                MulticastCommunicationError = new SCommunicationError(ECommunicationError.IS_EMPTY, true);
                return;
            }

            // Keeps devices that report multicast support and whose port is not a
            // LOGIClink_TunnelWrapper. Input order is kept, so the first survivor becomes master.
            allDevices = (from device in devices where (device.MulticastSupport && !(device.SerialPort is LOGIClink_TunnelWrapper)) select device).ToList();

            // A multicast group needs at least two members; with zero or one device left, the
            // status is FEW_DEVICES and nothing is connected. Example: three devices passed, two
            // without multicast support, one remains and the constructor stops here.
            if (allDevices?.Count <= 1)
            {
                MulticastCommunicationError = new SCommunicationError(ECommunicationError.FEW_DEVICES, true);
                return;
            }

            ShowAndLogDebugMessage("CONTAINER-ized", EDebugLevel.INFORMATION,  null);
          
            // Set before BroadcastConnect; if the connect fails, DisconnectContainer sets it back
            // to false.
            bMulticastActive = true;
            // The connect goes through the master, and ownership of the devices is only claimed
            // when it succeeds.
            if (!BroadcastConnect().IsError)
            {
                // Chunk size comes from the first entry of the list that was passed in, not from
                // the filtered list.
                ChunkSize = devices[0].ChunkSize;

                // Each device may belong to only one container. If a device already has one,
                // DisconnectContainer releases the devices this loop claimed so far, because it
                // only clears Container where it equals this. The exception is then thrown, and
                // the other container keeps its devices.
                foreach (IMulticastCBDevice IMCBD in allDevices)
                    if (IMCBD.Container == null)
                        IMCBD.Container = this;
                    else
                    {
                        DisconnectContainer();
                        throw new Exception("Illegal / duplicate usage of container. Please wrap the container in a 'Using' block or dispose the old container before using same devices with a new container.");
                    }
            }
            else
            {
                //Catch connect/conversation errors
                DisconnectContainer();
            }

            // Runs on both the success and the failed-connect path, so every device in allDevices
            // has an empty queue once the constructor gets here. The status is set to NONE on both
            // paths.
            ClearQueue();
            MulticastCommunicationError = new SCommunicationError(ECommunicationError.NONE);
        }
        #endregion Ctor
        #region Multicast Connection

        /// <summary>
        /// Don't call unless desired to shutdown Multicast functionality!
        /// This should be done if you are not having details about this class or the corresponding lower-level drivers !!
        /// You're warned ;^).
        /// </summary>
        public void DisconnectContainer()
        {
            // The try/finally makes sure the closing log line is written even if disconnecting
            // throws.
            try
            {
                if (allDevices != null)
                {
                    ShowAndLogDebugMessage("de-CONTAINER-izing", EDebugLevel.INFORMATION, null);
                }

                // The result is not checked. BroadcastDisconnect turns its own exceptions into a
                // status, and with no devices it just returns NO_MASTER_DEVICE.
                BroadcastDisconnect();
                bMulticastActive = false;
                // Only devices still pointing to this container are released, so a device that
                // belongs to another container keeps it.
                if (allDevices != null)
                    foreach (IMulticastCBDevice IMCBD in allDevices)
                        if (IMCBD.Container == this)
                            IMCBD.Container = null;
            }
            finally
            {
                if (allDevices != null)
                {
                    ShowAndLogDebugMessage("de-CONTAINER-ized", EDebugLevel.INFORMATION,  null);
                }
            }
        }

        /// <summary>
        /// Disposes the Container.
        /// Called from generic dispose method.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            // disposedValue makes repeated Dispose calls harmless: DisconnectContainer runs at
            // most once, and only when disposing is true.
            if (!disposedValue)
            {
                
                if (disposing)
                {
                    DisconnectContainer();
                }

                disposedValue = true;
            }
        }

        /// <summary>
        /// Disposes the container.
        /// </summary>
        public void Dispose()
        {
            // Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in der Methode "Dispose(bool disposing)" weiter oben ein.
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
        #endregion Multicast Connection


        #region Queue

        /// <summary>
        /// Packet Queue for Communication.
        /// </summary>
        private Dictionary<IMulticastCBDevice, QueueInternal<(IMulticastCBDevice objDevice, SCommunicationError objCommError, byte[] aReceivedPacket, SPacketInfo objPacketInfos)>> Queue
        {
            // Takes the lock on this instance, waiting up to 500 ms. If the lock is not gained in
            // time, the field is still read; flagWasTaken ensures Exit is only called when Enter
            // succeeded. Monitor is reentrant, so nested access from a thread that already holds
            // the lock does not block.
            get
            {
                var flagWasTaken = false;
                try
                {
                    Monitor.TryEnter(this, 500, ref flagWasTaken);
                    return this.dictQueue;
                }
                finally
                {
                    if (flagWasTaken)
                        Monitor.Exit(this);
                }
            }
            // Same lock pattern as the getter; on a 500 ms timeout the assignment still happens
            // without the lock.
            set
            {
                var flagWasTaken = false;
                try
                {
                    Monitor.TryEnter(this, 500, ref flagWasTaken);
                    this.dictQueue = value;
                }
                finally
                {
                    if (flagWasTaken)
                        Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Clears multicast packet queue.
        /// </summary>
        /// <returns>Instance.</returns>
        protected MulticastCBContainerBase ClearQueue()
        {
            // Replaces the whole dictionary rather than emptying the queues, so a reference saved
            // earlier (as Unlock does) keeps the old entries. Needs allDevices to be non-null.
            this.Queue =
                new Dictionary<IMulticastCBDevice, QueueInternal<(IMulticastCBDevice objDevice, SCommunicationError objCommError, byte[] aReceivedPacket, SPacketInfo objPacketInfos)>>();

            // Only devices in allDevices get a queue; any other device is answered with
            // EMPTY_BUFFER by GetResultTransferRawPacket.
            foreach (var device in allDevices)
                Queue.Add(
                    device, new QueueInternal<(IMulticastCBDevice objDevice, SCommunicationError objCommError, byte[] aReceivedPacket, SPacketInfo objPacketInfos)>());
            return this;
        }
        #endregion


        #region Multicast API

        /// <summary>
        /// Size of the package. Communication will be fragmented into smaller, but equal
        /// chunks.
        /// </summary>
        protected internal int ChunkSize { get; set; } = -1;

        /// <summary>
        /// Container status.
        /// </summary>
        private SCommunicationError MulticastCommunicationError { get; set; } = new SCommunicationError(
            ECommunicationError.UNSUPPORTED_VALUE, true);

        /// <summary>
        /// The master is the first device of allDevices, and only its SendTransferRawPacket call
        /// writes to the port. Equals is used, so the device's own equality decides the match.
        /// </summary>
        protected internal bool IsMasterDevice(IMulticastCBDevice currentDevice)
        {
            if (allDevices != null && allDevices.Count > 0)
                return allDevices[0].Equals(currentDevice);
            else
                return false;
        }

        /// <summary>
        /// Connects to MC device list.
        /// </summary>
        protected internal SCommunicationError BroadcastConnect()
        {
            // Starts as NONE and is only replaced by an error result from the master.
            var iStatus = new SCommunicationError(ECommunicationError.NONE);
            ShowAndLogDebugMessage("BroadcastConnect()", EDebugLevel.INFORMATION,  null);
            try
            {
                if ((allDevices?.Count > 0) && (allDevices?[0] != null))
                {
                    // The master is given the whole list and performs the connect for all members.
                    var result = allDevices[0].MulticastConnect(allDevices);
                    if (result.IsError)
                    {
                        iStatus = result;
                    }
                }
                else
                {
                    // With no devices or a null first entry, there is no master to send through.
                    return new SCommunicationError(ECommunicationError.NO_MASTER_DEVICE, true);
                }
            }
            catch (Exception e)
            {
                // Exceptions become an UNHANDLED_EXCEPTION status, so a failed connect reaches the
                // constructor's else branch instead of throwing.
                return new SCommunicationError(ECommunicationError.UNHANDLED_EXCEPTION, e);
            }

            return iStatus;
        }

        /// <summary>
        /// Disconnects MC device list.
        /// </summary>
        protected internal SCommunicationError BroadcastDisconnect()
        {
            var iStatus = new SCommunicationError(ECommunicationError.NONE);
            ShowAndLogDebugMessage("BroadcastDisconnect()", EDebugLevel.INFORMATION, null);
            try
            {
                if ((allDevices?.Count > 0) && (allDevices?[0]!=null))
                {
                    // Mirrors BroadcastConnect: the master disconnects the whole list, and errors
                    // and exceptions come back as a status.
                    var result = allDevices[0].MulticastDisconnect(allDevices);
                    if (result.IsError)
                    {
                        iStatus = result;
                    }
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.NO_MASTER_DEVICE, true);
                }
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.UNHANDLED_EXCEPTION, e);
            }

            return iStatus;
        }

        /// <summary>
        /// Checks whether or not every device in the Multicast device list supports Dynamic ID reading.
        /// </summary>
        internal bool MulticastDynamicIDReadSupported(IMulticastCBDevice currentDevice, int iNumOfSizeBytes)
        {
            // With no devices the check passes by default.
            if ((allDevices?.Count > 0) && (allDevices[0] != null))
            {
                // If the master has no firmware or diag version, reading is taken as supported
                // without checking the others.
                if ((allDevices[0].ControlboxVersionInfo.FirmwareVersion == null) ||
                    (allDevices[0].ControlboxVersionInfo.DiagVersion == null))
                    return true;
                var firmwareVersion = allDevices[0].ControlboxVersionInfo.FirmwareVersion;
                var diagVersion = allDevices[0].ControlboxVersionInfo.DiagVersion;
                // Every device must report exactly the master's firmware and diag version.
                // Version.CompareTo returns a positive value for a null argument, so a device
                // missing either version fails here.
                foreach (var currDevice in allDevices)
                {
                    if ((firmwareVersion.CompareTo(currDevice.ControlboxVersionInfo.FirmwareVersion) != 0) ||
                        (diagVersion.CompareTo(currDevice.ControlboxVersionInfo.DiagVersion) != 0))
                        return false;

                    if (currDevice.ControlboxVersionInfo.FirmwareVersion.CompareTo(new Version(0, 0, 0, 1)) >= 0 &&
                        currDevice.ControlboxVersionInfo.DiagVersion.CompareTo(new Version(0, 0, 0, 1)) >= 0)
                        continue;
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Sends a byte-array packet to the serial port by multicast channel.
        /// </summary>
        /// <param name="currentDevice">Current device</param>
        /// <param name="aPacketToSend">complete packet with all header and nessesary informations.</param>
        /// <param name="iBytesToSend">For internal use only. aPacketToSend.Length must equal iBytesToSend</param>
        /// <param name="iBytesToReceive">How much bytes are expected to be returned?</param>
        /// <returns>SCommunicationError with a detailed error message: use EnumerationStringConverter(SCommunicationError) to solve enums to string.</returns>
        protected internal SCommunicationError SendTransferRawPacket(IMulticastCBDevice currentDevice, byte[] aPacketToSend, int iBytesToSend,
            int iBytesToReceive)
        {
            // iBytesWritten stays 0 when nothing is sent, which still passes the >= 0 check below,
            // so a read-only call works.
            int iBytesReceived = 0, iBytesRead = 0, iBytesWritten = 0;
            Stopwatch iMeasureRuntime = new Stopwatch();
            // The shared status is reset at the start of every call. Later steps overwrite it with
            // the error they return on, or with the last per-device error.
            MulticastCommunicationError =
                new SCommunicationError(
                    ECommunicationError.OK);
            try
            {
                // Only the master writes. For any other device this block does nothing, and
                // control moves on to the queue peek further down.
                if ((allDevices?.Count > 0) && (allDevices[0] != null))
                {
                    if (allDevices?[0].Equals(currentDevice) ?? false)
                    {
                        MulticastCommunicationError =
                            new SCommunicationError(
                                ECommunicationError.OK);


                        // um is the master; its port carries the one multicast write for the whole
                        // group.
                        var um = allDevices[0];
                        // Both buffers are emptied before writing, so stale bytes are not taken
                        // for a reply.
                        um.SerialPort.DiscardInBuffer();
                        um.SerialPort.DiscardOutBuffer();
                        //multicast send (broadcast) for TX data to all devices
                        if (iBytesToSend > 0)
                        {
                            iMeasureRuntime.Start();
                            // One write to the multicast send address reaches all devices. The
                            // whole array is written regardless of iBytesToSend, which is only
                            // compared afterwards.
                            iBytesWritten = um.SerialPort.Write(um.MultiCastSendAddress, aPacketToSend, 0, aPacketToSend.Length);
                            iMeasureRuntime.Stop();
                            ShowAndLogDebugMessage($"MCWrite: {iMeasureRuntime.ElapsedMilliseconds}", EDebugLevel.INFORMATION, null);
                            // A short write returns at once with the written count, and no device
                            // gets a queue entry for this request.
                            if (iBytesToSend != iBytesWritten)
                            {
                                ShowAndLogDebugMessage($"SendTransferRawPacket(): MCWrite: {iBytesWritten}", EDebugLevel.INFORMATION, null);
                                MulticastCommunicationError =
                                    new SCommunicationError(
                                        ECommunicationError.SERIAL_PORT_BYTES_WRITTEN_NOT_UNEQUAL_BYTES_REQUESTED_TO_WRITE,
                                        iBytesWritten);
                                return MulticastCommunicationError;
                            }
                        }
                    }
                }
                else
                {
                    //Error
                    MulticastCommunicationError =
                        new SCommunicationError(
                            ECommunicationError.NO_MASTER_DEVICE);
                    return MulticastCommunicationError;
                }
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessage("SendTransferRawPacket()", EDebugLevel.CRITICAL,  e);
                MulticastCommunicationError =
                    new SCommunicationError(
                        ECommunicationError.UNHANDLED_EXCEPTION, e);
                return MulticastCommunicationError;
            }

            // Second master check: the read phase runs only for the master. Other devices go to
            // the else branch and read their stored result.
            if (allDevices?[0].Equals(currentDevice) ?? false)
            {
                if (iBytesWritten >= 0)
                {
                    // now read TX answers from different devices with destinct receive address of each 
                    if (iBytesToReceive > 0)
                    {

                        try
                        {

                            // One growing buffer per device, filled chunk by chunk in round order.
                            var pktDataTransfer = new Dictionary<IMulticastCBDevice, List<byte>>();

                            // A negative ChunkSize (the default -1) means the whole reply is read
                            // in one piece.
                            var iMaxReadSize = (ChunkSize < 0) ? iBytesToReceive : ChunkSize;
                            int iReadTimeoutTemp = -1;
                            bool bPostChangeReadTimeOut = false;
                            bool bTimeout = false;

                            // Each round asks every device, in list order, for one chunk from
                            // its own multicast receive address. With iBytesToReceive 10 and
                            // ChunkSize 4, rounds start at 0, 4 and 8, and the last read requests
                            // the remaining 2 bytes. With ChunkSize -1, the whole reply is read in one round.
                            for (int count = 0; count <= iBytesToReceive - 1; count = count + iMaxReadSize)
                            {
                                foreach (var device in allDevices)
                                {

                                    var CurrDevice = device;
                                    // Each device answers on its own multicast receive address,
                                    // which keeps the replies apart.
                                    var arrMulticastAddress = device.ControlboxVersionInfo.ReceiveAddressPPPMulticast;
                                    // The last chunk is shorter: with 10 bytes expected and a
                                    // chunk size of 4, count 8 gives Min(4, 2) = 2.
                                    var byExpectedPayloadLength = Math.Min(iMaxReadSize, iBytesToReceive - count);

                                    byte[] recData = new byte[byExpectedPayloadLength];
                                    bool bTimeoutCurrent = false;

                                    //All devices are ready to transmit tx data, that's because 
                                    //we can set an increased big timeout to each device, after the first device returned a packet
                                    //this should also speed up read performance in cases where the first,the master device is much slower
                                    //than the required multicast replies
                                    iReadTimeoutTemp = CurrDevice.SerialPort.ReadTimeout;

                                    // After the first device in the call has delivered data, every
                                    // later read uses the device's BulkReadTimeout instead of its
                                    // normal ReadTimeout. The normal value saved just above is
                                    // restored right after the read, so the very first read waits
                                    // with the normal timeout.
                                    if (bPostChangeReadTimeOut) CurrDevice.SerialPort.ReadTimeout = CurrDevice.BulkReadTimeout;

                                    // The loop body runs once, for applyTimeOutCounter 0 only; the
                                    // break below just leaves it early.
                                    for (int applyTimeOutCounter = 0; applyTimeOutCounter <= 0; applyTimeOutCounter++)
                                    {
                                        iMeasureRuntime.Restart();
                                        // recData becomes the array the read hands back through
                                        // the out parameter; the array allocated above is only its
                                        // initial value.
                                        iBytesRead = CurrDevice.SerialPort.Read(arrMulticastAddress, out recData, 0, byExpectedPayloadLength);
                                        iMeasureRuntime.Stop();
                                        ShowAndLogDebugMessage($"Read: {iMeasureRuntime.ElapsedMilliseconds}", EDebugLevel.INFORMATION, null);
                                        ShowAndLogDebugMessage("SendTransferRawPacket(): BytesToRead: " + CurrDevice.SerialPort.BytesToRead, EDebugLevel.VERBOSE, null);
                                        // Only logs when more bytes are waiting than the read
                                        // buffer holds; the read itself is not affected.
                                        if (CurrDevice.SerialPort.BytesToRead > CurrDevice.SerialPort.ReadBufferSize)
                                        {
                                            ShowAndLogDebugMessage(">>>>  SendTransferRawPacket() BUFFER EXCEEDED!!! Max: " + CurrDevice.SerialPort.ReadBufferSize, EDebugLevel.WARNING, null);
                                        }

                                        // Any read shorter than the chunk counts as a timeout for
                                        // this device.
                                        if (iBytesRead != byExpectedPayloadLength)
                                        {
                                            ShowAndLogDebugMessage("SendTransferRawPacket(): iBytesReceived <> iBytesToReceive: ToRecieve: " + byExpectedPayloadLength + " / Received: " + iBytesRead, EDebugLevel.WARNING, null);
                                            if (applyTimeOutCounter == 0)
                                            {
                                                bTimeoutCurrent = true;
                                                break;
                                            }

                                            //don't expect more than the first packet per iteration
                                            //symetrical answers from the devices is expected
                                        }
                                        else
                                            bTimeoutCurrent = false;
                                    }

                                    if (bPostChangeReadTimeOut) CurrDevice.SerialPort.ReadTimeout = iReadTimeoutTemp;

                                    // A timeout empties every device's buffer and sets bTimeout,
                                    // which ends the outer loop after this round. The foreach over
                                    // devices is not left here, so this device's recData and the
                                    // reads of later devices in the same round are still appended
                                    // afterwards.
                                    if (bTimeoutCurrent)
                                    {
                                        ShowAndLogDebugMessage("SendTransferRawPacket(): TIMEOUT", EDebugLevel.ERROR, null);
                                        bTimeout = true;
                                        foreach (var allDevice in allDevices)
                                        {
                                            if (!pktDataTransfer.ContainsKey(allDevice))
                                                pktDataTransfer.Add(allDevice, new List<byte>());
                                            pktDataTransfer[allDevice].Clear();
                                            pktDataTransfer[allDevice].AddRange(new byte[] { });
                                        }
                                        MulticastCommunicationError = new SCommunicationError(
                                            ECommunicationError.SERIAL_PORT_TIMED_OUT);
                                    }

                                    // A chunk that starts with 0xFE and has at least 2 bytes is an
                                    // error reply. Every device's buffer is replaced by that same
                                    // chunk, the remaining devices of the round are skipped and
                                    // the outer loop stops, so all devices end up with the error
                                    // packet.
                                    if (CheckForError(recData))
                                    {
                                        bTimeout = true;
                                        foreach (var allDevice in allDevices)
                                        {
                                            if (!pktDataTransfer.ContainsKey(allDevice))
                                                pktDataTransfer.Add(allDevice, new List<byte>());
                                            pktDataTransfer[allDevice].Clear();
                                            pktDataTransfer[allDevice].AddRange(recData);
                                        }

                                        break;
                                    }

                                    if (!pktDataTransfer.ContainsKey(CurrDevice))
                                        pktDataTransfer.Add(CurrDevice, new List<byte>());

                                    // Set after the first device has been handled, so the bulk
                                    // timeout applies from the second read on.
                                    bPostChangeReadTimeOut = true;

                                    pktDataTransfer[CurrDevice].AddRange(recData);
                                }

                                // Only the last device's read count of each round is added, so
                                // iBytesReceived tracks one device's total: three devices, 10
                                // bytes and chunk size 4 give 4 + 4 + 2 = 10.
                                iBytesReceived += iBytesRead;

                                if (bTimeout) break;
                            }

                            // Tests only the count of the last read; if it was 0, no device gets a
                            // queue entry from this call.
                            if (iBytesRead > 0)
                            {
                                foreach (KeyValuePair<IMulticastCBDevice, List<byte>> postResponseBuffer in pktDataTransfer)
                                {
                                    // This is the info that gets queued. Only the error branch
                                    // below replaces it with the filled
                                    // refPacketInfoForAttributions, so success and data replies
                                    // are queued with a bare SPacketInfo.
                                    var objPackenINFOS = new SPacketInfo(postResponseBuffer.Key.DeviceClassType);

                                    bool iError = false;
                                    bool iErrorTimeout = false;
                                    bool iCorrupted = false;


                                    IMulticastCBDevice currentDevice2 = postResponseBuffer.Key;
                                    byte[] receivedBytes = postResponseBuffer.Value.ToArray();

                                    SCommunicationError retVal = new SCommunicationError(ECommunicationError.OK, receivedBytes.Length);

                                    // Initial value only; CheckDataErrorMessage sets the real code
                                    // through its out parameter.
                                    ControlBoxXCP.EXCPErrorPacketCode eErrorCode = ControlBoxXCP.EXCPErrorPacketCode.ERR_CMD_SYNCH;

                                    byte[] aErrorCodeDataPacket = Array.Empty<byte>();

                                    SPacketInfo refPacketInfoForAttributions = new SPacketInfo(postResponseBuffer.Key.DeviceClassType);

                                    // The reply is first checked for the success form, then for
                                    // the error form, and anything else is treated as plain data.
                                    // The LIN style is used for every device.
                                    if (ControlBoxXCP.CheckSuccessMessage(receivedBytes, ControlBoxXCP.EXCPStyle.LIN, out aErrorCodeDataPacket))
                                    {
                                        ShowAndLogDebugMessage("SendTransferRawPacket(): Success-Packet received", EDebugLevel.VERBOSE, null);
                                        refPacketInfoForAttributions.PacketType = EPacketType.SUCCESS_MESSAGE;
                                        refPacketInfoForAttributions.RawDataPacket = receivedBytes;


                                        refPacketInfoForAttributions.ErrorCodeDataPacket = aErrorCodeDataPacket; refPacketInfoForAttributions.DateTimeString = DateTime.Now.ToString();
                                    }
                                    else if (ControlBoxXCP.CheckDataErrorMessage(receivedBytes, ControlBoxXCP.EXCPStyle.LIN, out eErrorCode, out aErrorCodeDataPacket))
                                    {
                                        ShowAndLogDebugMessage(
                                            $"SendTransferRawPacket(): Error-Packet: {eErrorCode.ToString()} as answer for: {BitConverter.ToString(aPacketToSend)}",
                                            EDebugLevel.WARNING, null);
                                        refPacketInfoForAttributions.PacketType = EPacketType.ERROR_MESSAGE; refPacketInfoForAttributions.ErrorCode = eErrorCode; refPacketInfoForAttributions.ErrorCodeDataPacket = aErrorCodeDataPacket; refPacketInfoForAttributions.RawDataPacket = receivedBytes; refPacketInfoForAttributions.DateTimeString = DateTime.Now.ToString(); objPackenINFOS = refPacketInfoForAttributions;

                                        iError = true;
                                    }
                                    else
                                    {
                                        refPacketInfoForAttributions.PacketType = EPacketType.DATA_PACKET; refPacketInfoForAttributions.ErrorCodeDataPacket = new byte[] { }; refPacketInfoForAttributions.RawDataPacket = receivedBytes; refPacketInfoForAttributions.DateTimeString = DateTime.Now.ToString();

                                        // This compares this device's buffer length with
                                        // iBytesToReceive. A short non-empty buffer gives
                                        // SEGMENT_TOO_SHORT and an emptied buffer gives TIMED_OUT.
                                        if (receivedBytes.Length != iBytesToReceive)
                                        {
                                            if (receivedBytes.Length != 0)
                                            {
                                                iErrorTimeout = true;
                                            }
                                            else
                                            {
                                                iCorrupted = true;
                                            }
                                        }
                                    }

                                    // At most one of the three flags is set, since they come from
                                    // separate branches.
                                    if (iError)
                                    {
                                        retVal = new SCommunicationError(ECommunicationError.SERIAL_PORT_ERROR_MESSAGE_RECEIVED, new GarroVik.Communication.Base.DataTypes.SCommunicationError.SErrorSpecifier<ControlBoxXCP.EXCPErrorPacketCode>((ControlBoxXCP.EXCPErrorPacketCode)refPacketInfoForAttributions.ErrorCode), refPacketInfoForAttributions);
                                    }

                                    if (iCorrupted)
                                    {
                                        retVal = new SCommunicationError(ECommunicationError.SERIAL_PORT_TIMED_OUT);
                                    }

                                    if (iErrorTimeout)
                                    {
                                        // The count attached is iBytesRead, the last single read
                                        // of the call, not this device's buffer length.
                                        retVal = new SCommunicationError(ECommunicationError.SERIAL_PORT_PACKET_SEGMENT_TOO_SHORT, iBytesRead, refPacketInfoForAttributions);
                                    }

                                    if (retVal.IsError)
                                    {
                                        // Hook for subclasses. Its return value is not used, so it
                                        // can act on a failure but cannot change what is queued.
                                        HandleFailures(currentDevice2, retVal);
                                    }

                                    var xx = (currentDevice2, retVal, receivedBytes, objPacketInfos: objPackenINFOS);

                                    // The shared status ends up as the error of the last failing
                                    // device in dictionary order; devices without an error leave
                                    // it untouched.
                                    if (xx.retVal.IsError)
                                        MulticastCommunicationError = retVal;

                                    // Every device in pktDataTransfer gets one entry per call,
                                    // errors included. Queue values are QueueInternal, so this
                                    // Enqueue also updates Last.
                                    Queue[currentDevice2].Enqueue(xx);

                                }

                            }



                        }
                        catch (Exception e)
                        {
                            // Exceptions in the read phase return UNHANDLED_EXCEPTION; entries
                            // this call has already queued stay queued.
                            ShowAndLogDebugMessage("SendTransferRawPacket()", EDebugLevel.CRITICAL,  e);
                            MulticastCommunicationError =
                                new SCommunicationError(
                                    ECommunicationError.UNHANDLED_EXCEPTION, e);
                            return MulticastCommunicationError;
                        }
                    }
                }
                else
                {
                    // Reached only with a negative write count.
                    ShowAndLogDebugMessage($"SendTransferRawPacket(): Write: {iBytesWritten}", EDebugLevel.VERBOSE, null);
                    MulticastCommunicationError =
                        new SCommunicationError(
                            ECommunicationError.SERIAL_PORT_BYTES_WRITTEN_NOT_UNEQUAL_BYTES_REQUESTED_TO_WRITE,
                            iBytesWritten);
                    return MulticastCommunicationError;
                }
            }
            else
            {
                // Non-master devices read nothing from the port. They look at the head of their
                // own queue with Peek, so the entry stays for GetResultTransferRawPacket, and they
                // return its stored error with its byte count. With an empty queue they fall
                // through and return OK with 0 bytes.
                if ((Queue?.ContainsKey(currentDevice)??false) && (Queue[currentDevice].Count>0) && (Queue[currentDevice].Peek().aReceivedPacket != null))
                {
                    var x = Queue[currentDevice].Peek();
                    if (x.aReceivedPacket != null)
                        iBytesReceived = x.aReceivedPacket.Length;

                    MulticastCommunicationError =
                        new SCommunicationError(x.objCommError, iBytesReceived);
                    return MulticastCommunicationError;
                }
            }

            // A plain OK is replaced by OK carrying the received count; an error status is
            // returned unchanged.
            if (MulticastCommunicationError.ErrorCode == ECommunicationError.OK)
            {
                MulticastCommunicationError =
                    new SCommunicationError(
                        ECommunicationError.OK
                        , iBytesReceived);
            }

            return MulticastCommunicationError;
        }

        /// <summary>
        /// Only the first byte is tested: 0xFE followed by at least one more byte counts as an
        /// error reply, and the second byte is only logged. Null or shorter packets return false.
        /// </summary>
        private bool CheckForError(byte[] aPacket)
        {
            bool returnValue = false;

            if ((aPacket != null) && (aPacket.Length >= 2) && (aPacket[0] == 0xFE))
            {
                //do nothing with the content, just signal either the error response packet error or a missing response by returning true
                ShowAndLogDebugMessage(">>>>>>>>> ERROR packet 0x" + aPacket[1].ToString("X2") + " returned <<<<<<<<<<<", EDebugLevel.WARNING, null);
                returnValue = true;
            }
            return returnValue;
        }

        protected internal (IMulticastCBDevice device, SCommunicationError commError, byte[] aReceivedPacket, SPacketInfo objPacketInfos) GetResultTransferRawPacket(IMulticastCBDevice device, int iBytesToReceive)
        {
            // With nothing to receive, the queue is left alone; SendTransferRawPacket also queues
            // nothing when iBytesToReceive is 0.
            if (iBytesToReceive > 0)
            {
                // Each call removes one entry, so results come out in request order. A missing or
                // empty queue gives EMPTY_BUFFER and an empty packet.
                if ((Queue?.ContainsKey(device) ?? false) && (Queue[device].Count > 0))
                    return Queue[device].Dequeue();
                else
                    return (device, new SCommunicationError(ECommunicationError.EMPTY_BUFFER), Array.Empty<byte>(),
                        new SPacketInfo(device.DeviceClassType));
            }

            return (device, new SCommunicationError(ECommunicationError.OK), Array.Empty<byte>(),
                new SPacketInfo(device.DeviceClassType));
        }

        /// <summary>
        /// Called from SendTransferRawPacket for each device whose reply was classed as an error;
        /// the base version returns the error unchanged.
        /// </summary>
        protected virtual SCommunicationError HandleFailures(IMulticastCBDevice device,
            SCommunicationError commError)
        {
            //Do nothing special here so far
            //Could be implemented in derived classes
            return commError;
        }

        internal SCommunicationError Unlock(ControlBoxXCP.ERESOURCE ERessourceToUnlock)
        {

            var ReturnEnum = new SCommunicationError(ECommunicationError.OK);

            // The current dictionary is set aside and restored in finally. Results queued before
            // the unlock survive it, and anything queued during the unlock is dropped.
            var XX = Queue;
            try
            {
                ClearQueue();

                // Devices are unlocked in list order, and the loop stops at the first error, whose
                // status is returned; later devices are not tried.
                foreach (var device in allDevices)
                {
                    ReturnEnum = device.ExecuteUnlockResource(ERessourceToUnlock);
                    if (ReturnEnum.IsError)
                        break;
                }

                return ReturnEnum;
            }
            finally
            {
                Queue = XX;
            }
        }

        protected internal static bool compareArraysEqual(byte[] btarFirst, byte[] btarSecond)
        {
            return compareArraysEqual(btarFirst, btarSecond, false);
        }

        protected internal static bool compareArraysEqual(byte[] btarFirst, byte[] btarSecond
            , bool bFillLeadingZeros)
        {
            // The same reference, including both being null, counts as equal.
            if (btarFirst == btarSecond)
                return true;

            if ((btarFirst == null) || (btarSecond == null))
                return false;

            // Array.Resize works on the local parameters, so the caller's arrays are not changed.
            // It adds zeros at the end of the shorter array: with padding on, {1, 2} and {1, 2, 0}
            // compare equal, while {0, 1, 2} does not.
            if (bFillLeadingZeros)
            {
                if (btarFirst.Length > btarSecond.Length)
                    Array.Resize(ref btarSecond, btarFirst.Length);
                else if (btarSecond.Length > btarFirst.Length)
                    Array.Resize(ref btarFirst, btarSecond.Length);
            }

            // Without padding, arrays of different lengths are never equal.
            if (btarFirst.Length != btarSecond.Length)
                return false;

            for (int index = 0; index < btarFirst.Length; index++)
                if (btarFirst[index] != btarSecond[index])
                    return false;

            return true;
        }
        #endregion Multicast API
        #region helper class
        /// <summary>
        /// Queue that also remembers the most recently enqueued item in Last.
        /// </summary>
        protected class QueueInternal<T> : Queue<T>
        {
            public T Last { get; set; }

            /// <summary>
            /// Hides the base Enqueue with new, so Last is only updated when the call is made
            /// through a QueueInternal reference. Dequeue leaves Last unchanged.
            /// </summary>
            public new void Enqueue(T item)
            {
                Last = item;
                base.Enqueue(item);
            }
        }
        #endregion



    }
}
