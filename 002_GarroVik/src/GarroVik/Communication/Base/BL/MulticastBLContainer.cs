/*
 * Groups several multicast-capable bootloader devices so that one write and one read by the first
 * device in the list (the master) serve all of them. The constructor filters the devices, sends a
 * broadcast connect through the master, and marks each device as owned by this container. It then
 * builds one response queue per device. In each round the master's Read collects every device's
 * response from the shared serial port and enqueues one entry per device; every device's own Read,
 * the master's included, then dequeues its entry, so the master must read first.
 * DisconnectContainer and Dispose send a broadcast disconnect and release the devices;
 * MulticastCommunicationError keeps the outcome of the latest step.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Runtime.CompilerServices;

using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
namespace GarroVik.Communication.Base.BL
{
    /// <summary>
    /// Throughout the class, allDevices[0] is the master: only it sends, reads from the port and
    /// fills the queues, and the broadcast connect and disconnect are issued through it.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class MulticastBLContainer : IDisposable
    {
        #region Multicast

        /// <summary>
        /// Passes a null port and hands the captured caller file, member and line on explicitly, so
        /// the log shows where this method was called from rather than the wrapper below.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the already-built text in a Lazy so that both string overloads share the one
            // Lazy-based path.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Adds the fixed module name and the current thread ID as Lazy values, so they are
            // produced only when the central logger actually uses them.
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Module tag passed to the central logger for every message from this class.
        /// </summary>
        private static string C_DEBUG_NAME = "MC_CONTAINER_BL";

        /// <summary>
        /// Backing field for the Queue property: one FIFO of (device, error, data) entries per
        /// device, filled by the master's Read and drained by each device's Read.
        /// </summary>
        private Dictionary<IMulticastBLDevice, QueueInternal<(IMulticastBLDevice dev, SCommunicationError err, byte[] data)>> dictQueue;
        /// <summary>
        /// Filtered device list with the master at index 0; it stays null when the constructor got
        /// an empty list, and most members check for that.
        /// </summary>
        protected List<IMulticastBLDevice> allDevices;
        /// <summary>
        /// Byte count of the master's latest Write; a non-master Write returns this same shared
        /// value.
        /// </summary>
        private int iBytesSent;

        /// <summary>
        /// Returns the live list, not a copy; when there is no list a fresh empty one is returned,
        /// so items added to it are not kept.
        /// </summary>
        public List<IMulticastBLDevice> DeviceList
        {
            get
            {
                if (allDevices == null) return new List<IMulticastBLDevice>();
                else return allDevices;
            }
        }

        /// <summary>
        /// Keeps devices whose runtime type is a strict subclass of typeFilterList (the type itself
        /// does not match) and that also implement IMulticastBLDevice, then continues in the main
        /// constructor.
        /// </summary>
        public MulticastBLContainer(Type typeFilterList, List<UnknownBootloader> devices) : this(devices.Where(o => o.GetType().IsSubclassOf(typeFilterList) & typeof(IMulticastBLDevice).IsAssignableFrom(o.GetType())).Cast<IMulticastBLDevice>().ToList()) { }
        /// <summary>
        /// Keeps only the entries that implement IMulticastBLDevice and continues in the main
        /// constructor.
        /// </summary>
        public MulticastBLContainer(List<UnknownBootloader> devices) : this(devices.OfType<IMulticastBLDevice>().ToList()) {  }
        /// <summary>
        /// Starts as NOT_INITIALIZED; the constructor, Write and Read each overwrite it with their
        /// latest result.
        /// </summary>
        private SCommunicationError MulticastCommunicationError { get; set; } = new SCommunicationError(ECommunicationError.NOT_INITIALIZED, true);

        public MulticastBLContainer(List<IMulticastBLDevice> devices)
        {
            // An empty list leaves allDevices null and stops here with INVALID_ARGUMENT, so no
            // connect is sent and no queues exist.
            if (devices?.Count <= 0)
            {
                MulticastCommunicationError = new SCommunicationError(ECommunicationError.INVALID_ARGUMENT);
                return;
            }

            // Drops devices without multicast support and those whose serial port is the LOGIClink
            // tunnel wrapper type.
            allDevices = devices.Where(o => o.MulticastSupport && !(o.SerialPort is Wrapper.LIN.LOGIClink_TunnelWrapper)).ToList();
            // Multicast is only relevant for more than 1 device.
            if (allDevices?.Count <= 1)
            {
                // With zero or one device left, the filtered list is kept but no connect is sent
                // and no queues are built.
                MulticastCommunicationError = new SCommunicationError(ECommunicationError.MULTICAST_NOT_SUPPORTED);
                return;
            }

            ShowAndLogDebugMessage("CONTAINER-ized", EDebugLevel.INFORMATION);

            // Devices are claimed only after the master's broadcast connect succeeded.
            if (!BroadcastConnect().IsError)
            {
                foreach (var device in allDevices)
                {
                    // A device is claimed only when no container owns it yet.
                    if (device.Container == null)
                    {
                        device.Container = this;
                    }
                    else
                    {
                        // Before throwing, DisconnectContainer sends the broadcast disconnect and
                        // releases only the devices already claimed by this container; a device
                        // owned by another container keeps its owner.
                        DisconnectContainer();
                        throw new Exception($"Illegal / duplicate usage of container. Please wrap the container in a 'Using' block or dispose the old container before using same devices with a new container.");
                    }
                }
            }
            else
            {
                // Make sure the devices stay un-containered.
                DisconnectContainer();
            }

            // Runs on both the success path and the failed-connect path, giving every filtered
            // device an empty queue.
            ClearQueue();

            MulticastCommunicationError = new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// Sends the broadcast disconnect, then clears Container on each device still pointing at
        /// this container. Also called from Dispose and from the failure paths of the constructor.
        /// </summary>
        public void DisconnectContainer()
        {
            try
            {
                if (allDevices != null)
                {
                    ShowAndLogDebugMessage("de-CONTAINER-izing", EDebugLevel.INFORMATION);
                }

                // Container is cleared on every device owned by this container even if the
                // disconnect returns an error; that error is not looked at.
                BroadcastDisconnect();

                if (allDevices != null)
                {
                    foreach (IMulticastBLDevice dev in allDevices)
                    {
                        // Checking for this container keeps a device that another container owns
                        // untouched.
                        if (dev.Container == this)
                        {
                            dev.Container = null;
                        }
                    }
                }
            }
            finally
            {
                // The closing log entry is written even when the disconnect or the release loop
                // throws.
                if (allDevices != null)
                {
                    ShowAndLogDebugMessage("de-CONTAINER-ized", EDebugLevel.INFORMATION);
                }
            }
        }

        #region IDisposable Support
        /// <summary>
        /// Guards Dispose so that a second call does nothing.
        /// </summary>
        private bool disposedValue = false;
        /// <summary>
        /// Set before DisconnectContainer runs during Dispose, so BroadcastDisconnect accepts a
        /// missing or empty device list without reporting OBJECT_NOT_INITIALIZED.
        /// </summary>
        bool disposingValue = false;

        /// <summary>
        /// Only an explicit Dispose(true) disconnects; with false the object is just marked
        /// disposed.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    disposingValue = true;
                    DisconnectContainer();
                }

                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion


        //This class overrides the Enqueue() method to always set the 'Last' field
        protected class QueueInternal<T> : Queue<T>
        {
            /// <summary>
            /// Most recent item given to Enqueue; Dequeue does not clear it.
            /// </summary>
            public T Last { get; set; }

            /// <summary>
            /// Hides the base method instead of overriding it, so Last is updated only when the
            /// call goes through a QueueInternal-typed reference, as the Queue dictionary's values
            /// are.
            /// </summary>
            public new void Enqueue(T item)
            {
                Last = item;
                base.Enqueue(item);
            }
        }

        /// <summary>
        /// Tries for up to 500 ms to lock this instance, then reads or replaces the dictionary
        /// reference even if the lock was not taken, and releases the lock only if it was acquired.
        /// The lock covers only the reference itself, not later Add, Enqueue or Dequeue calls on
        /// the dictionary or its queues.
        /// </summary>
        private Dictionary<IMulticastBLDevice, QueueInternal<(IMulticastBLDevice dev, SCommunicationError err, byte[] data)>> Queue
        {
            get
            {
                // Locking on this itself? Should be reasonably safe as the container is handling all responses and rerouting them internally.
                bool bSuccess = System.Threading.Monitor.TryEnter(this, 500);

                try
                {
                    return dictQueue;
                }
                finally
                {
                    if (bSuccess)
                    {
                        System.Threading.Monitor.Exit(this);
                    }
                }
            }

            set
            {
                // Same 500 ms attempt as the getter; the assignment happens whether or not the
                // lock was obtained.
                bool bSuccess = System.Threading.Monitor.TryEnter(this, 500);

                try
                {
                    dictQueue = value;
                }
                finally
                {
                    if (bSuccess)
                    {
                        System.Threading.Monitor.Exit(this);
                    }
                }
            }
        }

        /// <summary>
        /// Replaces the whole dictionary, dropping any unread responses, and adds an empty queue
        /// for each device in allDevices. Needs a non-null allDevices. Returns this so calls can be
        /// chained.
        /// </summary>
        protected MulticastBLContainer ClearQueue()
        {
            Queue = new Dictionary<IMulticastBLDevice, QueueInternal<(IMulticastBLDevice dev, SCommunicationError err, byte[] data)>>();

            foreach (var dev in allDevices)
            {
                Queue.Add(dev, new QueueInternal<(IMulticastBLDevice dev, SCommunicationError err, byte[] data)>());
            }

            return this;
        }

        /// <summary>
        /// A device counts as master only when it equals the first list entry; with no list or an
        /// empty list the answer is false.
        /// </summary>
        protected internal bool IsMasterDevice(IMulticastBLDevice currentDevice)
        {
            return (allDevices != null) && (allDevices.Count > 0) && allDevices[0].Equals(currentDevice);
        }

        /// <summary>
        /// Returns 0 when the constructor stopped before building a list.
        /// </summary>
        internal int GetNumberOfMulticastDevices()
        {
            if (allDevices != null)
            {
                return allDevices.Count;
            }

            return 0;
        }

        /// <summary>
        /// Builds a bit mask from each device's first PPP receive address byte, measured from
        /// C_PPP_RESPONSE; only offsets 0 to 7 fit in the byte.
        /// </summary>
        public byte GetConnectionMask()
        {
            byte bRet = 0;

            foreach (var dev in allDevices)
            {
                try
                {
                    if (dev.ReceiveAddressPPPMulticast != null && dev.ReceiveAddressPPPMulticast.Length > 0)
                    {
                        // Example: a first address byte of C_PPP_RESPONSE + 3 gives 1 << 3 = 8,
                        // setting bit 3 (0b00001000); devices at offsets 0 and 3 together give 9.
                        bRet |= (byte)(1 << (dev.ReceiveAddressPPPMulticast[0] - GarroVik.Communication.LIN.Base.UnknownXCPOnLINControlbox.C_PPP_RESPONSE));
                    }
                    else
                    {
                        // A device with no PPP address is logged and adds no bit, but the loop
                        // goes on.
                        ShowAndLogDebugMessage("Missing PPP address info", EDebugLevel.ERROR);
                    }
                }
                catch (OverflowException)
                {
                    // ignore
                }
            }

            return bRet;
        }

        /// <summary>
        /// Sends a single connect through the master for the whole list. An error from the master
        /// is returned as is, an exception becomes DEVICES_EXCEPTION, and a missing or empty list
        /// becomes OBJECT_NOT_INITIALIZED.
        /// </summary>
        protected internal SCommunicationError BroadcastConnect()
        {
            SCommunicationError eRet = new SCommunicationError(ECommunicationError.NO_ERROR);

            ShowAndLogDebugMessage($"BroadcastConnect()", EDebugLevel.INFORMATION);

            try
            {
                if ((allDevices?.Count > 0) && (allDevices?[0] != null))
                {
                    // The master receives the full list, itself included, and handles the connect
                    // for all of them.
                    SCommunicationError err = allDevices[0].MulticastConnect(allDevices);

                    if (err.IsError)
                    {
                        eRet = err;
                    }
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.OBJECT_NOT_INITIALIZED);
                }
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.DEVICES_EXCEPTION, e);
            }

            return eRet;
        }

        /// <summary>
        /// Mirror of BroadcastConnect for disconnect, with one difference: while disposing, a
        /// missing or empty list returns NO_ERROR instead of OBJECT_NOT_INITIALIZED.
        /// </summary>
        protected internal SCommunicationError BroadcastDisconnect()
        {
            SCommunicationError eRet = new SCommunicationError(ECommunicationError.NO_ERROR);
            ShowAndLogDebugMessage($"BroadcastDisconnect()", EDebugLevel.INFORMATION);
            try
            {
                if ((allDevices?.Count > 0) && (allDevices?[0] != null))
                {
                    // The master handles the disconnect for every device in the list.
                    SCommunicationError err = allDevices[0].MulticastDisconnect(allDevices);

                    if (err.IsError)
                    {
                        eRet = err;
                    }
                }
                else if (!disposingValue)
                {
                    // During dispose, it is legit to have the device list empty already, e.g. if someone uses the containerized port "elsewhere" (a wrapper usage is eradicated as a result of a Dispose within the container).
                    return new SCommunicationError(ECommunicationError.OBJECT_NOT_INITIALIZED);
                }
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.DEVICES_EXCEPTION, e);
            }

            return eRet;
        }

        protected internal void Wait(IMulticastBLDevice currentDevice)
        {
            if ((allDevices?.Count > 0) && (allDevices?[0] != null))
            {
                if (allDevices?[0].Equals(currentDevice) ?? false)
                {
                }
            }
        }

        // Blocking
        protected internal SCommunicationError Write(IMulticastBLDevice currentDevice, byte[] buffer, int offset, int count)
        {
            // Only the master sends; any other device falls through to the final return and gets
            // NO_ERROR with the byte count of the master's latest write.
            var sw = new Stopwatch();

            try
            {
                if ((allDevices?.Count > 0) && (allDevices?[0] != null))
                {
                    if (allDevices?[0].Equals(currentDevice) ?? false)
                    {
                        // Resets the shared result before sending, so a failure left over from an
                        // earlier step does not linger into this round.
                        MulticastCommunicationError = new SCommunicationError(ECommunicationError.NO_ERROR);
                        IMulticastBLDevice dev = allDevices[0];
                        iBytesSent = 0;
                        // Emptying both port buffers first drops stale responses from earlier
                        // rounds, so the master's later Read sees only replies to this frame.
                        currentDevice.SerialPort.DiscardInBuffer();
                        currentDevice.SerialPort.DiscardOutBuffer();
                        // A count of zero or less sends nothing and returns NO_ERROR with 0 bytes.
                        if (count > 0)
                        {

                            sw.Start();
                            // The frame goes to the master's multicast send address, so one write
                            // reaches every device.
                            iBytesSent = currentDevice.SerialPort.Write(dev.MultiCastSendAddress, buffer, offset, count);
                            sw.Stop();
                            ShowAndLogDebugMessage("MCWrite: " + (sw.ElapsedMilliseconds).ToString(), EDebugLevel.INFORMATION);


                            // A short write returns NO_WILL_TO_SEND with the number of bytes
                            // actually sent.
                            if (count != iBytesSent)
                            {
                                ShowAndLogDebugMessage($"Write(): MCWrite: {iBytesSent}", EDebugLevel.ERROR);
                                MulticastCommunicationError = new SCommunicationError(ECommunicationError.NO_WILL_TO_SEND, iBytesSent);
                                return MulticastCommunicationError;
                            }
                        }
                    }
                }
                else
                {
                    MulticastCommunicationError = new SCommunicationError(ECommunicationError.OBJECT_NOT_INITIALIZED);
                    return MulticastCommunicationError;
                }
            }
            catch (Exception e)
            {
                ShowAndLogDebugMessage("Write()", EDebugLevel.CRITICAL, e);
                MulticastCommunicationError = new SCommunicationError(ECommunicationError.DEVICES_EXCEPTION, e);
                return MulticastCommunicationError;
            }
            MulticastCommunicationError = new SCommunicationError(ECommunicationError.NO_ERROR, iBytesSent);
            return MulticastCommunicationError;
        }

        /// <summary>
        /// For the master this first reads every device's response and enqueues one entry per
        /// device; then every caller, the master included, dequeues its own entry. A non-master
        /// calling before the master has read finds an empty queue and gets
        /// BL_NOT_CONNECTED_VIA_CONTAINER.
        /// </summary>
        protected internal SCommunicationError Read(IMulticastBLDevice currentDevice, out byte[] buffer, int offset, int count)
        {
            int read = 0;
            // With offset 0 and count 8 the caller gets an 8-byte buffer; any positive offset
            // makes it shorter than offset + count, so the size check below answers
            // BUFFER_TOO_SMALL.
            buffer = new byte[count - offset];
            var sw = new Stopwatch();
            // A count of zero or less goes straight to BUFFER_TOO_SMALL without touching the port.
            if (count > 0)
            {
                //It's the master currently servicing the multicast; calculate the responses
                if (allDevices?[0].Equals(currentDevice) ?? false)
                {
                    try
                    {
                        //At the end of this try, the queues will be filled with the responses for each bootloader
                        var matchedBytes = new Dictionary<IMulticastBLDevice, List<byte>>();

                        bool secondrun = false;
                        foreach (var bl in allDevices)
                        {
                            // Each device is read in list order from its own PPP receive address
                            // on the master's port.
                            byte[] source = bl.ReceiveAddressPPPMulticast;
                            var tempbuffer2 = new byte[count];
                            bool timeout = false;

                            //Faster timeout for all except the first.
                            int backtimeout = 0;
                            // From the second device on, the port timeout is swapped for that
                            // device's ReadTimeout during its read and restored afterwards; the
                            // master's own read keeps the port's timeout.
                            if (secondrun)
                            {
                                backtimeout = currentDevice.SerialPort.ReadTimeout;
                                currentDevice.SerialPort.ReadTimeout = bl.ReadTimeout;
                            }

                            sw.Restart();
                            // tempbuffer2 is replaced by the out array the port returns, so its
                            // starting allocation is not used.
                            read = currentDevice.SerialPort.Read(source, out tempbuffer2, 0, count);
                            sw.Stop();
                            ShowAndLogDebugMessage("Read: " + (sw.ElapsedMilliseconds).ToString(), EDebugLevel.INFORMATION);

                            //Restore CURRENT (ie. MASTER) val
                            if (secondrun)
                            {
                                currentDevice.SerialPort.ReadTimeout = backtimeout;
                            }

                            ShowAndLogDebugMessage($"Read(): BytesToRead: {currentDevice.SerialPort.BytesToRead}", EDebugLevel.VERBOSE);
                            // Only logs a warning when pending input reaches the port's buffer
                            // size; reading goes on.
                            if (currentDevice.SerialPort.BytesToRead >= currentDevice.SerialPort.ReadBufferSize)
                            {
                                ShowAndLogDebugMessage($">>>>  Read() BUFFER EXCEEDED!!! Max: {currentDevice.SerialPort.ReadBufferSize}", EDebugLevel.WARNING);
                            }

                            // Any short read, even a partial one, counts as a timeout.
                            if (read != count)
                            {
                                //Timeout occured regardless of whether it got some data or not.
                                ShowAndLogDebugMessage($"Read(): iBytesReceived <> iBytesToReceive: ToRecieve: {count} / Received: {read}", EDebugLevel.WARNING);
                                timeout = true;
                            }

                            // Returns at once with STATE_TIMEOUT: later devices are not read and
                            // nothing is enqueued for any device in this round.
                            if (timeout)
                            {
                                ShowAndLogDebugMessage($"Read(): TIMEOUT", EDebugLevel.ERROR);
                                MulticastCommunicationError = new SCommunicationError(ECommunicationError.STATE_TIMEOUT);
                                return MulticastCommunicationError;
                            }

                            //Add the BLs to the dictionary to store their responses to be dispatched to the queues later.
                            if (!matchedBytes.ContainsKey(bl))
                            {
                                matchedBytes.Add(bl, new List<byte>());
                            }
                            // Stores this device's response until all devices have been read, then
                            // everything is dispatched together.
                            matchedBytes[bl].AddRange(tempbuffer2);


                            secondrun = true;
                        }

                        // Every short read has already returned, so read equals count here
                        // whenever at least one device was read.
                        if (read > 0)
                        {
                            //CheckMultiCastResponse() is overriden in the subclasses with LIN/CAN specific implementations.
                            //This can discard some of the response bytes
                            var outbytes = new List<byte>();
                            // The master's device-specific check sees all collected responses
                            // together; when it returns true, its outbytes replace every device's
                            // data below.
                            bool hasLeftovers = allDevices[0].CheckMultiCastResponse(matchedBytes, out outbytes);

                            //Iterate through all the bootloaders with their recieved responses
                            foreach (var matchedPair in matchedBytes)
                            {
                                //All expects resonses by default unless CheckMultiCastResponse is adjusted in the subclasses
                                bool bret = false;
                                var bl = matchedPair.Key;
                                var bytes = matchedPair.Value.ToArray();

                                // Each entry starts as NO_ERROR carrying its own length; with
                                // leftovers the data is replaced but that reported length stays.
                                SCommunicationError ret = new SCommunicationError(ECommunicationError.NO_ERROR, bytes.Length);

                                //Checking for the return value here would've dropped the data
                                //This also will discard some bytes, but we decided that it seems a wiser choice within the current infrastructure.
                                if (hasLeftovers)
                                    bytes = outbytes.ToArray();

                                //If a checked bootloader doesn't have data, add an error for it.
                                if (bytes.Length != count)
                                    bret = true;

                                if (bret)
                                {
                                    // A length different from count marks the entry
                                    // NOT_EQUAL_LENGTH; the data is still enqueued so the device
                                    // can see what arrived.
                                    ret = new SCommunicationError(ECommunicationError.NOT_EQUAL_LENGTH, bytes.Length);
                                }

                                //Enqueue the responses
                                (IMulticastBLDevice dev, SCommunicationError err, byte[] data) res = (bl, ret, bytes);
                                // Exactly one entry per device is added for each successful master
                                // read.
                                Queue[bl].Enqueue(res);

                            }
                        }
                    }
                    catch (Exception e)
                    {
                        ShowAndLogDebugMessage("Read()", EDebugLevel.CRITICAL, e);
                        MulticastCommunicationError = new SCommunicationError(ECommunicationError.DEVICES_EXCEPTION, e);
                        return MulticastCommunicationError;
                    }
                }

                //Each of the BL threads pulls the queue to get their buffered results
                if (Queue?.ContainsKey(currentDevice) ?? false)
                {
                    // A missing entry or a head entry with null data gives
                    // BL_NOT_CONNECTED_VIA_CONTAINER, and the entry is left in the queue.
                    if (Queue[currentDevice].Count > 0 && Queue[currentDevice].Peek().data != null)
                    {
                        (IMulticastBLDevice dev, SCommunicationError err, byte[] data) result = Queue[currentDevice].Dequeue();

                        SCommunicationError err = result.err;
                        var datlen = 0;
                        if (result.data != null) datlen = result.data.Length;

                        // An error entry is returned with its own error and data length, and the
                        // caller's buffer keeps its fresh zeroed contents.
                        if (!err.IsError)
                        {

                            try
                            {
                                // Copies only when the buffer holds offset + count bytes and the
                                // entry is exactly count bytes long.
                                if (buffer?.Length >= offset + count)
                                {
                                    if (result.data.Length == count)
                                    {
                                        if (buffer?.Length - offset >= result.data.Length)
                                        {
                                            Array.Copy(result.data, 0, buffer, offset, count);
                                            MulticastCommunicationError = new SCommunicationError(err, datlen);
                                            return MulticastCommunicationError;
                                        }
                                        else
                                        {
                                            buffer = result.data;
                                            MulticastCommunicationError = new SCommunicationError(ECommunicationError.NOT_EQUAL_LENGTH, result.data.Length);
                                            return MulticastCommunicationError;
                                        }
                                    }
                                    else
                                    {
                                        // An entry of the wrong length replaces the caller's
                                        // buffer with the raw response and reports
                                        // NOT_EQUAL_LENGTH with its real length.
                                        buffer = result.data;
                                        MulticastCommunicationError = new SCommunicationError(ECommunicationError.NOT_EQUAL_LENGTH, result.data.Length);
                                        return MulticastCommunicationError;
                                    }
                                }
                                else
                                {
                                    // Reached whenever the buffer from the first step is shorter
                                    // than offset + count.
                                    MulticastCommunicationError = new SCommunicationError(ECommunicationError.BUFFER_TOO_SMALL);
                                    return MulticastCommunicationError;
                                }
                            }
                            catch (Exception e)
                            {
                                MulticastCommunicationError = new SCommunicationError(ECommunicationError.DEVICES_EXCEPTION, e);
                                return MulticastCommunicationError;
                            }

                        }
                        else
                        {
                            MulticastCommunicationError = new SCommunicationError(err, datlen);
                            return MulticastCommunicationError;
                        }
                    }
                    else
                    {
                        MulticastCommunicationError = new SCommunicationError(ECommunicationError.BL_NOT_CONNECTED_VIA_CONTAINER);
                        return MulticastCommunicationError;
                    }
                }
                else
                {
                    // A device without a queue, for example one that was filtered out in the
                    // constructor, cannot read through this container.
                    MulticastCommunicationError = new SCommunicationError(ECommunicationError.BL_NOT_CONNECTED_VIA_CONTAINER);
                    return MulticastCommunicationError;
                }
            }
            else
            {
                // Result of the count check at the start of Read.
                MulticastCommunicationError = new SCommunicationError(ECommunicationError.BUFFER_TOO_SMALL);
                return MulticastCommunicationError;
            }

        }
        #endregion Multicast
    }

}
