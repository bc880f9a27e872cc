using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Base;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO.Ports;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;
using LOGIClinkAPINet;

namespace GarroVik.Communication.Wrapper.LogicLink
{
    /// <summary>
    /// A PortWrapper class encapsulating a LOGIClink Interface.
    /// Port Name looks like "USB-LL0", whereas "USB-LL0" ist the Name of the first found Interface.
    /// An optional device address may follow the name, e.g. "USB-LL0-11-22-33-44-55-66".
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
	public class LOGIClink_PortWrapper : PortIdentifier, IPortWrapper, IPortIdentifier
    {
        public const string C_PORTNAME_PREFIX = "USB-LL";
        protected const byte C_ALLOWED_INTERFACED = 13;
        private bool bIsOpen;
        private void ShowAndLogDebugMessage(string s,
            EDebugLevel iDebugLevel,
            Exception e = null,
            [CallerFilePath]string filePath="",
            [CallerMemberName]string memberName = "",
            [CallerLineNumber]int callingLineNum = -1){
            // call static method
            ShowAndLogDebugMessageStatic(s,
                iDebugLevel,
                this,
                e,
                filePath,
                memberName,
                callingLineNum);
        }
        private static void ShowAndLogDebugMessageStatic(string s,
            EDebugLevel iDebugLevel,
            IPortIdentifier port,
            Exception e = null,
            [CallerFilePath]string filePath="",
            [CallerMemberName]string memberName = "",
            [CallerLineNumber]int callingLineNum = -1){

            ShowAndLogDebugMessageStatic(
                new Lazy<string>(() => s),
                iDebugLevel,
                port,
                e,
                filePath,
                memberName,
                callingLineNum
                );
        }
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s,
            EDebugLevel iDebugLevel,
            IPortIdentifier port,
            Exception e = null,
            [CallerFilePath]string filePath="",
            [CallerMemberName]string memberName = "",
            [CallerLineNumber]int callingLineNum = -1){
                // Name and thread ID are passed as Lazy values, so they are built only when the
                // message is actually written.
                Communication.ShowAndLogDebugMessage(
                    new Lazy<string>(() => C_DEBUG_NAME),
                    new Lazy<string>(() => Communication.GetThreadID()),
                    s,
                    iDebugLevel,
                    port,
                    e,
                    filePath,
                    memberName,
                    callingLineNum);
        }
        // Helper function to output a debug message including hex data of a byte array
        // bytes are converted to hex string and a debug message is written
        private void ShowAndLogDebugMessage(string s,
            EDebugLevel iDebugLevel,
            Byte[] data,
            [CallerFilePath]string filePath="",
            [CallerMemberName]string memberName = "",
            [CallerLineNumber]int callingLineNum = -1){
            ShowAndLogDebugMessageStatic(
                new Lazy<string>(()=>s + 
                    " : " +
                    ((data?.Length > 0) ? BitConverter.ToString(data) : "null|empty")),
                iDebugLevel,
                this,
                null,
                filePath,
                memberName,
                callingLineNum
                );
        }
        /// <summary>
        /// Port identifier (without parity mode)
        /// </summary>
        private string sPortName = C_PORTNAME_PREFIX;
        /// <summary>
        /// Contains optional address path from port name
        /// port name "USB-LL0-11-22-33" ==> access to device with address 11-22-33 on LOGIClink interface USB-LL0
        /// port name "USB-LL0" ==> access to the device that has been discovered at last scan
        /// </summary>
        private byte[] aOptionalPortAddress = new Byte[0];
        /// <summary>
        /// Scan timeout
        /// </summary>
        public int ScanTimeout { get; set; } = 10;
        /// <summary>
        /// Callback for scan results
        /// </summary>
        public System.EventHandler<LOGIClinkAPINet.ll_scan_result> CallbackAdress = LL_ScanCBFunctionCallbackStatic;

        public virtual int BaudRate { get; set; } = 115200;
		public virtual Encoding Encoding { get; set; } = Encoding.ASCII;

		public LOGIClink_PortWrapper()
        {
        }

        public override EPortType PortType
        {
            get { return EPortType.LOGICLINK_WRAPPER; }
        }

        protected static LOGIClinkAPI LOGIClink { get { return LOGIClinkAPI.GetInstance; } }

        public Version GetLOGIClinkVersion
        {
            get
            {
                uint iVersionMajor; uint iVersionMinor; uint iVersionRev; uint iVersionApi; byte iVersionType;
                // The library is queried with device 0 here, unlike the BLE and WIFI variants
                // below.
                if(LOGIClink.GetFwVersion(0, out iVersionMajor, out iVersionMinor, out iVersionRev, out iVersionApi, out iVersionType) == ll_status_t.SUCCESS)
                {
                    ShowAndLogDebugMessage(string.Format("LOGIClink version: {0}.{1}.{2}:{3}_{4}", iVersionMajor, iVersionMinor, iVersionRev, iVersionApi, iVersionType),
                        EDebugLevel.INFORMATION);
                }
                try
                {
                    // Casting a uint above int.MaxValue gives a negative number, which makes
                    // Version throw; that case returns "0.0.0".
                    return new Version((int)iVersionMajor, (int)iVersionMinor, (int)iVersionRev, (int)iVersionApi);
                }
                catch (Exception)
                {
                    return new Version("0.0.0");
                }
            }
        }

        public Version GetBLEVersion
        {
            get
            {
                uint iVersionMajor; uint iVersionMinor; uint iVersionRev; uint iVersionApi; byte iVersionType;
                if(LOGIClink.GetFwVersion(ll_device_t.BLE, out iVersionMajor, out iVersionMinor, out iVersionRev, out iVersionApi, out iVersionType) == ll_status_t.SUCCESS)
                {
                    ShowAndLogDebugMessage(string.Format("LOGIClink BLE version: {0}.{1}.{2}:{3}_{4}", iVersionMajor, iVersionMinor, iVersionRev, iVersionApi, iVersionType),
                        EDebugLevel.INFORMATION);
                }
                try
                {
                    return new Version((int)iVersionMajor, (int)iVersionMinor, (int)iVersionRev, (int)iVersionApi);
                }
                catch (Exception)
                {
                    return new Version("0.0.0");
                }
            }
        }

        public Version GetWIFIVersion
        {
            get
            {
                uint iVersionMajor; uint iVersionMinor; uint iVersionRev; uint iVersionApi; byte iVersionType;
                if(LOGIClink.GetFwVersion(ll_device_t.WIFI, out iVersionMajor, out iVersionMinor, out iVersionRev, out iVersionApi, out iVersionType) == ll_status_t.SUCCESS)
                {
                    ShowAndLogDebugMessage(string.Format("LOGIClink WIFI version: {0}.{1}.{2}:{3}_{4}", iVersionMajor, iVersionMinor, iVersionRev, iVersionApi, iVersionType),
                        EDebugLevel.INFORMATION);
                }
                try
                {
                    return new Version((int)iVersionMajor, (int)iVersionMinor, (int)iVersionRev, (int)iVersionApi);
                }
                catch (Exception)
                {
                    return new Version("0.0.0");
                }
            }
        }

        public string GetAPIWrapperVersion
        {
            get
            {
                uint i;
                if (LOGIClink.GetApiVersion(out i) == ll_status_t.SUCCESS)
                {
                    ShowAndLogDebugMessage(string.Format("LOGIClink API .net Wrapper version: {0}",
                            i.ToString()),
                        EDebugLevel.INFORMATION);
                }
                // The single API number is returned as text, since Version needs at least two parts.
                return i.ToString();
            }
        }

        public string GetAPIVersion
        {
            get
            {
                uint i;
                if (LOGIClink.GetApiVersion(out i) == ll_status_t.SUCCESS)
                {
                    ShowAndLogDebugMessage(string.Format("LOGIClink API version: {0}",
                            (i).ToString()),
                        EDebugLevel.INFORMATION);
                }
                return i.ToString();
            }
        }

        public EInternalProductVariant GetProductVariant
        {
            get
            {
                ulong sn; ushort m; ll_version_t v;
                if (LOGIClink.GetLLSerialNumber(out sn, out m, out v) == ll_status_t.SUCCESS)
                {
                    // Any variant other than COMPACT_ECO_ATMEL, and a failed serial number query,
                    // is treated as STANDARD.
                    switch (v)
                    {
                        case ll_version_t.STANDARD:
                            return EInternalProductVariant.STANDARD;
                        case ll_version_t.COMPACT_ECO_ATMEL:
                            return EInternalProductVariant.COMPACT_ECO;
                        default:
                            return EInternalProductVariant.STANDARD;
                    }
                }
                else
                {
                    return EInternalProductVariant.STANDARD;
                }
            }
        }
        /// <summary>
        /// Active port mode (BlueLoop mode)
        /// </summary>
        public virtual EPortMode ActivePortMode { get; set; }


        /// <summary>
        /// returns port name
        /// on set: Checks for optional portname address an sets aOptionalPortAddress
        /// </summary>
        public override string PortName
        {
            get
            {
                string Port = sPortName;
                return Port;
            }
            set
            {
                sPortName = value;
                aOptionalPortAddress = new Byte[0];
                string sAddress;
                // short name: only the interface name is given, else name followed by an address
                if (sPortName.Length > C_PORTNAME_PREFIX.Length + 2)
                {
                    /////////////////////////////////////////////////

                    //check if sPortName contains address part. if not: default aOptionalPortAddress = 0
                    sAddress = sPortName.Remove(0, C_PORTNAME_PREFIX.Length);

                    // check if address format is valid: XX:XX:XX:XX:XX:XX or XX-XX-XX-XX-XX-XX
                    string[] split;
                    if (sAddress.Contains(":") || sAddress.Contains("-"))
                    {
                        split = sAddress.Split(':', '-');
                    }
                    else
                    {
                        sPortName = C_PORTNAME_PREFIX + "0";
                        return;
                    }
                    // set optional port address array (Suffix from port name)
                    aOptionalPortAddress = new byte[split.Length];
                    for (int i = 0; i < split.Length; i++)
                    {
                        // Each part is parsed as hex; a part above FF or with non-hex characters
                        // makes Convert.ToByte throw out of the setter, after sPortName has
                        // already been replaced.
                        aOptionalPortAddress[i] = Convert.ToByte(split[i], 16);
                    }

                    /////////////////////////////////////////////////
                }
            }
        }

        /// <summary>
        /// Interface identifier (from portname). byte string representation 
        /// </summary>
        private byte[] PortNameAddress { get { return this.aOptionalPortAddress; } }

        /// <summary>
        /// check if optional port is given
        /// </summary>
        private bool UseOptionalAddress { get { return PortNameAddress?.Length > 1;}}
        
        /// <summary>
        /// Indicates if port is open (internal variable)
        /// </summary>
        public virtual bool IsOpen { get { return bIsOpen; } }
		
        /// <summary>Set or returns WriteBufferSize</summary>
		public virtual int WriteBufferSize { get; set; }

        // dummy parameters //
        public virtual int DataBits { get; set; }
		public virtual Parity Parity { get; set; }
		public virtual StopBits StopBits { get; set; }
        public virtual bool DtrEnable { get; set; }
        public virtual byte ParityReplace { get; set; }
        public virtual int ReadBufferSize { get; set; }
        public virtual int ReadTimeout { get; set; }
        public virtual int WriteTimeout { get; set; }
        /// <summary>
        /// No data is ever buffered, so this is always 0.
        /// </summary>
        public virtual int BytesToRead { get { return 0; } } //not implemented

        public LOGIClink_PortWrapper.SInterface LOGIClinkDeviceAddress
        {
            get
            {
                // Returned when nothing matches: a USB interface with an empty address.
                LOGIClink_PortWrapper.SInterface sInterface_toBeReturned = new LOGIClink_PortWrapper.SInterface(ll_intf.USB, new byte[0]);

                if(this.UseOptionalAddress)
                {
                    foreach(KeyValuePair<string, SInterface> kvp in LOGIClinkDevices)
                    {
                        // Addresses are compared through their hex text, since byte arrays compare
                        // by reference; "0B-16" matches any array holding 0x0B, 0x16.
                        if(BitConverter.ToString(kvp.Value.LL_Address).Equals(BitConverter.ToString(this.PortNameAddress)))
                        {
                            sInterface_toBeReturned = kvp.Value;
                            break;
                        }
                    }
                }
                else
                {
                    if (LOGIClinkDevices?.ContainsKey(PortName) ?? false)
                    {
                        sInterface_toBeReturned = LOGIClinkDevices[PortName];
                    }
                }
                return sInterface_toBeReturned;
            }
        }
        /// <summary>
        /// Returns a correct parsed address.
        /// Formats handled: 
        /// Add leading zeros, until the address has a length of 12
        /// </summary>
        /// <param name="serial"></param>
        /// <returns></returns>
        public static string GetParsedAddress(string serial)
        {
            // Format Address
            MaskedTextProvider m = new MaskedTextProvider("aa:aa:aa:aa:aa:aa");

            // Add Leading 0s
            string padded = serial.PadLeft(12, '0');

            // Try to Set new MaskedText
            bool b = m.Set(padded);
            if (b)
            {
                // If the mask rejects the text, e.g. longer than 12 characters, the input is
                // returned as given.
                return m.ToDisplayString();
            }
            else
            {
                // If sth. went wrong
                return serial;
            }

        }
        /// <summary>
        /// Adds a Device to the Dictionary <SInterface>
        /// This step is necessary because the lowest level API only gives access to an interface.
        /// The higher layer device concept of this wrapper checks for optional addresses 
        /// and will situatively open connections to distinct devices that are connected at the same interface.
        /// If the device name is not yet in the dictionary, it is added as USB interface with the given address.
        /// </summary>
        /// <param name="sDeviceIdentifier"></param>
        public static string AddDevice(string sDeviceIdentifier, byte[] aPortNameAddress)
        {
            string deviceName = GetDeviceName(sDeviceIdentifier, aPortNameAddress);
            // An empty name or an already known name leaves the dictionary as it is; new entries
            // are always stored as USB.
            if (!deviceName.Equals(string.Empty) && LOGIClinkDevices != null && !LOGIClinkDevices.ContainsKey(deviceName))
            {
                LOGIClinkDevices.TryAdd(deviceName, new SInterface(ll_intf.USB, aPortNameAddress));
            }
            return deviceName;
        }

        /// <summary>
        /// Removes a device by optional address from LOGIClink device list
        /// </summary>
        /// <param name="sDeviceIdentifier"></param>
        /// <param name="aPortNameAddress"></param>
        /// <returns></returns>
        public static bool RemoveDevice(string sDeviceIdentifier, byte[] aPortNameAddress)
        {
            bool bResult = false;
            // Before any scan has filled the dictionary there is nothing to match, so the result
            // is false.
            if(LOGIClinkDevices.Keys.Count != 0) //in case of LR devices, which haven't scanned through LL_ScanCBFusnctionCallbackStatic yet
            {
                foreach(KeyValuePair<string, SInterface> kvp in LOGIClinkDevices)
                {
                    // Every entry with the same address is removed, not just the first one.
                    if(BitConverter.ToString(kvp.Value.LL_Address).Equals(BitConverter.ToString(aPortNameAddress)))
                    {
                        bResult = true;
                        LOGIClink_PortWrapper.SInterface sInterface;
                        LOGIClink_PortWrapper.LOGIClinkDevices.TryRemove(kvp.Key, out sInterface);
                    }
                }
            }
            return bResult;
        }

        /// <summary>
        /// Returns the name of the device with the given address, or a new name if the address is unknown
        /// </summary>
        /// <param name="sDeviceIdentifier"></param>
        /// <param name="aPortNameAddress"></param>
        /// <returns>DeviceName</returns>
        public static string GetDeviceName(string sDeviceIdentifier, byte[] aPortNameAddress)
        {
            // An identifier without ':' or '-' is returned unchanged and the address is not used.
            if (sDeviceIdentifier.Contains(":") || sDeviceIdentifier.Contains("-"))
            {
                string[] split = sDeviceIdentifier.Split(':', '-');

                // For all other Matching Devices we used Port.Key == sDeviceIdentifier
                sDeviceIdentifier = "";
                bool bFound = false;
                int biggestIndex = -1;

                if (LOGIClinkDevices.Keys.Count != 0) //in case of LR devices, which haven't scanned through LL_ScanCBFusnctionCallbackStatic yet
                {
                    foreach (KeyValuePair<string, SInterface> kvp in LOGIClinkDevices)
                    {
                        if (BitConverter.ToString(kvp.Value.LL_Address).Equals(BitConverter.ToString(aPortNameAddress)))
                        {
                            // save the key
                            bFound = true;
                            sDeviceIdentifier = kvp.Key;
                        }
                        // record biggest index
                        if(Int32.TryParse(kvp.Key.Replace(C_PORTNAME_PREFIX, ""), out int index))
                        {
                            if(index > biggestIndex)
                            {
                                biggestIndex = index;
                            }
                        }
                    }
                }

                // found address return the saved key or name a new device
                if (!bFound)
                {
                    // An unknown address is named one above the highest index in use; with no such
                    // keys biggestIndex stays -1 and the name is "USB-LL0".
                    sDeviceIdentifier = C_PORTNAME_PREFIX + (biggestIndex + 1).ToString();
                }
            }
            return sDeviceIdentifier;
        }

        /// <summary>
        /// Builds DeviceList
        /// </summary>
        /// <returns></returns>
        public static List<string> GetLOGIClinkPortsDisplayable()
        {
            // Each listing starts from an empty dictionary, so the names handed out before are
            // forgotten and reassigned from "USB-LL0" in scan order.
            LOGIClinkDevices = new ConcurrentDictionary<string, SInterface>();
            List<string> foundPorts = GetLOGIClinkPortsDisplayable(LL_ScanCBFunctionCallbackStatic, LOGIClinkDevices);

            return foundPorts;
        }

        /// <summary>
        /// returns the address of a discovered interface during scan
        /// </summary>
        /// <param name="sPort"></param>
        /// <returns></returns>
        public static byte[] GetDeviceAddress(string sPort)
        {
            if (LOGIClinkDevices?.ContainsKey(sPort) ?? false)
            {
                return LOGIClinkDevices[sPort].LL_Address;
            }
            else
            {
                return new byte[0];
            }

        }

        public static string GetDeviceAddressAsHex(string sPort)
        {
            return BitConverter.ToString(GetDeviceAddress(sPort)).Replace("-", "").ToUpper();
        }

        protected static List<string> GetLOGIClinkPortsDisplayable(EventHandler<ll_scan_result> ScanCallBackFunction, ConcurrentDictionary<string, SInterface> dicLOGIClinkDevices)
        {
            ll_status_t iResult = ll_status_t.SUCCESS;    // no error

            try
            {
                // start new scan
                if (iResult == ll_status_t.SUCCESS | iResult == ll_status_t.NO_SUCH_INTERFACE)
                {
                    LOGIClink.RegisterScanCallback(ScanCallBackFunction);
                    iResult = LOGIClink.Scan();
                    // The scan reports through the callback; the short pause gives reports time to
                    // land before the dictionary is read and the callback removed.
                    Thread.Sleep(10);
                    if (iResult == ll_status_t.SUCCESS && dicLOGIClinkDevices.Count != 0)
                    {
                        List<string> li = new List<string>();
                        li.AddRange(dicLOGIClinkDevices.Keys);
                        return li;
                    }
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                // The callback is removed on every path, including exceptions, so a later scan
                // does not feed a stale handler.
                LOGIClink.DeregisterScanCallback(ScanCallBackFunction);
            }
            // Any failure, an exception or an empty scan all give an empty list, never null.
            return new List<string>();
        }

        public virtual string[] GetAvailablePorts()
        {
            return GetLOGIClinkPortsDisplayable().ToArray();
        }

        public virtual string[] GetPortNames()
        {
            return GetLOGIClinkPortsDisplayable().ToArray();
        }

        /// <summary>
        /// Static fuction because it can't have a void return argument & the call back function can't be subscribed.
        /// so it can React on the call back function if necessary.
        /// </summary>
        /// <param name="e">ll_scan_result</param>
        private static void LL_ScanCBFunctionCallbackStatic(object sender, ll_scan_result e)
        {
            bool bLOGIClinkFound = false;
            // C_ALLOWED_INTERFACED is a bit mask tested against the interface value; results whose
            // interface shares no bit with it are dropped and never named.
            if((C_ALLOWED_INTERFACED & (int)e.intf) != 0)
            {
                // Scan reports can arrive when the dictionary has not been created yet, so it is
                // created here.
                if(LOGIClinkDevices == null)
                {
                    LOGIClinkDevices = new ConcurrentDictionary<string, SInterface>();
                }
                foreach(KeyValuePair<string, SInterface> kp in LOGIClinkDevices)
                {
                    // A repeat report is recognised only when both the address and the interface
                    // match, so one address seen on two interfaces gets two names.
                    if(BitConverter.ToString(kp.Value.LL_Address).Equals(BitConverter.ToString(e.ID)) && kp.Value.LL_Inferface == e.intf)
                    {
                        bLOGIClinkFound = true;
                    }
                }

                if(bLOGIClinkFound)
                {
                    ShowAndLogDebugMessageStatic("Already in DeviceList: " + BitConverter.ToString(e.ID),
                        EDebugLevel.WARNING,
                        null);
                    return;
                }

                // New names come from the current count: with "USB-LL0" and "USB-LL1" stored the
                // next is "USB-LL2". After a removal the count can match an existing name, and
                // TryAdd then drops the new device.
                int counter = LOGIClinkDevices.Keys.Count;
                // every device that is found gets a name ==> "USB-LL0", "USB-LL1", ...
                LOGIClinkDevices.TryAdd(C_PORTNAME_PREFIX + counter.ToString(), new SInterface(e.intf, e.ID));
                ShowAndLogDebugMessageStatic(C_PORTNAME_PREFIX + counter.ToString() + ": " + BitConverter.ToString(e.ID),
                    EDebugLevel.INFORMATION,
                    null);
            }
        }               

        internal virtual bool InterfaceFound
        {
            // The null-conditional makes a missing dictionary count as found, because null is not
            // equal to 0.
            get { return LOGIClinkDevices?.Count != 0 ? true : false; }
        }

        public virtual void Open()
        {
            ShowAndLogDebugMessage("Open()", EDebugLevel.INFORMATION);
            try
            {
                LOGIClink.RegisterScanCallback(CallbackAdress);
                ll_status_t iResult = LOGIClink.Scan();
                Thread.Sleep(10);
                // The port counts as open only when the scan succeeds and at least one device is
                // known; nothing is connected here.
                if (iResult == ll_status_t.SUCCESS && LOGIClinkDevices.Count != 0)
                {
                    this.bIsOpen = true;
                }
                else
                {
                    this.bIsOpen = false;
                }
            }
            catch (Exception)
            {
                this.bIsOpen = false;
            }
            finally
            {
                LOGIClink.DeregisterScanCallback(CallbackAdress);
            }
        }

        public void ScanNew()
        {
            try
            {
                // Unlike Open, the device list is cleared first and the port counts as open on a
                // successful scan even if no device was found.
                LOGIClinkDevices = new ConcurrentDictionary<string, SInterface>();
                LOGIClink.RegisterScanCallback(CallbackAdress);
                ll_status_t iResult = LOGIClink.Scan();
                Thread.Sleep(10);
                if (iResult == ll_status_t.SUCCESS)
                {
                    this.bIsOpen = true;
                }
                else
                {
                    this.bIsOpen = false;
                }
            }
            catch (Exception)
            {
                this.bIsOpen = false;
            }
            finally
            {
                LOGIClink.DeregisterScanCallback(CallbackAdress);
            }
        }

        /// <summary>
        /// closse LOGIClink port
        /// </summary>
        public virtual void Close()
        {
            ShowAndLogDebugMessage("Close()", EDebugLevel.INFORMATION);
            try
            {
                LOGIClink.Disconnect();
            }
            catch (Exception ex)
            {
                ShowAndLogDebugMessage("Close()", EDebugLevel.CRITICAL, ex);
            }
            finally
            {
                // The port is marked closed and its mode reset even if Disconnect throws.
                this.bIsOpen = false;
                this.ActivePortMode = EPortMode.NONE;
            }
        }

        public virtual void DiscardInBuffer()
        {
        }

        public virtual void DiscardOutBuffer()
        {
        }

        /// <summary>
        /// dummy: read does actually nothing and return -1
        /// </summary>
        /// <param name="buffer">out buffer</param>
        /// <param name="offset">offset in buffer</param>
        /// <param name="count">size of buffer</param>
        /// <returns>-1, no data was read</returns>
        public virtual int Read(out char[] buffer, int offset, int count)
        {
            buffer = new char[0];
            return -1;
        }

        /// <summary>
        /// dummy: read does actually nothing and return -1
        /// </summary>
        /// <param name="buffer">out buffer</param>
        /// <param name="offset">offset in buffer</param>
        /// <param name="count">size of buffer</param>
        /// <returns>-1, no data was read</returns>
        public virtual int Read(out byte[] buffer, int offset, int count)
        {
            buffer = new byte[0];
            return -1;
        }

        /// <summary>
        /// dummy: read does actually nothing and return -1
        /// <param name="address">receiver address</param>
        /// <param name="buffer">read buffer</param>
        /// <param name="offset">offset within buffer</param>
        /// <param name="count">number of bytes to read</param>
        /// <returns>-1, no data was read</returns>
        /// <seealso cref="Read(out byte[],int,int)"/>
        /// </summary>
        public virtual int Read(byte[] address, out byte[] buffer, int offset, int count)
        {
            buffer = new byte[0];
            return -1;
        }

        /// <summary>
        /// dummy: returns 0
        /// </summary>
        public virtual byte ReadByte()
        {
            return 0;
        }

        /// <summary>
        /// dummy: write does actually nothing
        /// 
        /// <param name="buffer">byte buffer to be written</param>
        /// <param name="offset">offset within buffer</param>
        /// <param name="count">number of bytes to write</param>
        /// </summary>
        public virtual void Write(byte[] buffer, int offset, int count)
        {
        }

        /// <summary>
        /// dummy: write does actually nothing
        /// 
        /// <param name="buffer">char buffer to be written</param>
        /// <param name="offset">offset within buffer</param>
        /// <param name="count">number of bytes to write</param>
        /// </summary>
        public virtual void Write(char[] buffer, int offset, int count)
        {
        }

        /// <summary>
        /// dummy: write does actually nothing and return -1
        /// </summary>
        public virtual int Write(byte[] address, byte[] buffer, int offset, int count)
        {
            return -1;
        }

        /// <summary>
        /// dummy: transfer does actually nothing and return -1
        /// </summary>
        /// <param name="WriteBuffer">write buffer</param>
        /// <param name="WriteOffset">offset in buffer</param>
        /// <param name="WriteCount">number of bytes to write</param>
        /// <param name="ReadBuffer">read buffer</param>
        /// <param name="ReadOffset">offset in buffer</param>
        /// <param name="ReadCount">number of bytes to read</param>
        /// <returns>-1, no data was read</returns>
        public virtual int TransferData(byte[] WriteBuffer, int WriteOffset, int WriteCount, out byte[] ReadBuffer, int ReadOffset, int ReadCount)
        {
            ReadBuffer = new byte[0];
            return -1;
        }

        public virtual int Identify()
        {
            try
            {
                // Identify connects, asks the device to identify itself and always disconnects,
                // even when Connect or Identify throws; the exception still propagates.
                LOGIClink.Connect(this.LOGIClinkDeviceAddress.LL_Inferface, this.LOGIClinkDeviceAddress.LL_Address);
                // Library success maps to 0; every other status maps to -1.
                return (LOGIClink.Identify() == ll_status_t.SUCCESS) ? 0 : -1;
            }
            finally
            {
                LOGIClink.Disconnect();
            }   
        }

        /// <summary>
        /// correctly free the object
        /// </summary>
        ~LOGIClink_PortWrapper()
        {
            // The finalizer calls Close only for an open port, since Close disconnects the shared library instance.
            if (this.bIsOpen)
            {
                Close();
            }
        }

        private static string C_DEBUG_NAME = "LL_PORT";

        /// <summary>
        /// The device list is static and shared by every wrapper instance, as is the library
        /// instance behind LOGIClink.
        /// </summary>
        protected static ConcurrentDictionary<string, SInterface> LOGIClinkDevices { get; set; } = new ConcurrentDictionary<string, SInterface>();
        // Structures to hold the LL interface ID as in ll_interface_enum + the ID as byte array
        public struct SInterface
        {
            public ll_intf LL_Inferface;
            public byte[] LL_Address;
            public SInterface(ll_intf ll_interface, byte[] address)
            {
                this.LL_Inferface = ll_interface;
                this.LL_Address = address;
            }
        }

        protected delegate void LL_ScanCallBackDelegate(object sender, LOGIClinkAPINet.ll_scan_result e);
    }
}
