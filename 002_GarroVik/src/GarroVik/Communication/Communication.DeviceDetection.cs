/*
 * Keeps a list of communication ports in step with USB hot-plug events, opens and closes the
 * serial port, and works out which kind of device is attached to that port. USBDeviceAttached and
 * USBDeviceRemoved filter each event by product type. They add ports to PortList or remove them
 * from it and raise PortDeviceAttached or PortDeviceRemoved. When a port is removed, its wrapper
 * can be stored in USBDevicePortCache so the same object is reused when that port name attaches
 * again. The detection methods need oSerial to be open and try device classes in a fixed order,
 * stopping at the first match. A duplicate-address result on the XCP on CAN or XCP on LIN bus ends
 * the search early.
 */
using System.Collections.Generic;
using System;
using System.Linq;
using System.Runtime.InteropServices;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.USB;
using GarroVik.Communication.LIN.Base;
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.Wrapper.PortList;
using GarroVik.Communication.Wrapper.DataTypes;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.Communication.Wrapper.LogicLink;
using GarroVik.Communication.CAN.Base;
using System.Threading.Tasks;
using EProductType = GarroVik.Communication.USB.EProductType;

namespace GarroVik.Communication
{
    public partial class Communication : IDeviceDetection
    {
        #region Members

        /// <summary>
        /// Handles each entry in the event list on its own. It skips entries without a port name or
        /// serial port, the excluded BabyLIN GUID, and product types whose PortDeviceAttachedFilter
        /// flag is off. Any other entry gets a wrapper that is added to PortList, with an exception
        /// logged as CRITICAL before the loop moves on to the next entry.
        /// </summary>
        private void USBDeviceAttached(object sender, List<GarroVik.Communication.USB.USBClass.USBDeviceEventArgs> e)
        {
            foreach (var eArg in e)
            {
                // Both values are needed later: PortName is upper-cased and used as the logical
                // name, and UsbSerialPort is passed to CommunicationPortWrapper.GetPortWrapper.
                if (eArg.DeviceIdentifier.PortName.Equals(string.Empty) || eArg.UsbSerialPort == null)
                {
                    continue;
                }
                if (eArg.DeviceIdentifier.Product == ESubType.BABYLIN)
                {
                    if (eArg.DeviceIdentifier.GUID.Equals(new Guid("0100fdd7-be5a-4808-91f5-05002bc60f72")))
                    {
                        // skip this BabyLIN variant - use the baseboard/carrier board CP210X_Console instead
                        continue;
                    }
                }
                // In C#, a continue inside this switch moves on to the next foreach entry. A false
                // filter flag therefore drops the device, and product types not listed here are
                // never filtered.
                switch (eArg.DeviceIdentifier.ProductType)
                {
                    case EProductType.SERIALPORT: if (!PortDeviceAttachedFilter.COMPorts) { continue; } break;
                    case EProductType.USB_SERIALPORT: if (!PortDeviceAttachedFilter.USBToSerialConverter) { continue; } break;
                    case EProductType.LOGICLINK_LIN_TUNNEL: if (!PortDeviceAttachedFilter.LOGIClinkLIN) { continue; } break;
                    case EProductType.LOGICLINK_USB: if (!PortDeviceAttachedFilter.LOGIClink) { continue; } break;
                    case EProductType.BABYLIN_LIN: if (!PortDeviceAttachedFilter.BabyLIN) { continue; } break;
                    case EProductType.USNIFF: if (!PortDeviceAttachedFilter.USniff) { continue; } break;
                    case EProductType.CHANTAL: if (!PortDeviceAttachedFilter.Chantal) { continue; } break;
                }

                try
                {
                    // The handler blocks until the task finishes or 3500 ms pass. On timeout, Wait
                    // returns false and only a warning is logged; the task is not cancelled and
                    // can still change PortList afterwards. An exception thrown inside the task
                    // comes back out of Wait as an AggregateException and reaches the catch below.
                    if (!Task.Run(() =>
                    {
                        // The default logical name is the upper-cased port name. Only the two
                        // LOGICAL_LIN subtypes can replace it with the name returned by a
                        // LOGIClink wrapper's AddDevice.
                        var logicalName = eArg.DeviceIdentifier.PortName.ToUpper();

                        switch (eArg.DeviceIdentifier.Product)
                        {
                            case ESubType.LOGICAL_LIN:
                            case ESubType.LOGICAL_LIN_WAKEUP5ms:
                                // Both sides are upper-cased, so the prefix test ignores case. For
                                // example, "lin-ll2" goes to the tunnel wrapper and "usb-ll2" goes
                                // to the port wrapper; any other prefix keeps the default name.
                                if (eArg.DeviceIdentifier.PortName.ToUpper().StartsWith("LIN-LL".ToUpper()))
                                {
                                    logicalName =
                                        LOGIClink_TunnelWrapper.AddDevice(
                                            eArg.DeviceIdentifier.PortName.ToUpper(),
                                            eArg.DeviceIdentifier.SerialNumberBytes);
                                }
                                else if (eArg.DeviceIdentifier.PortName.ToUpper().StartsWith("USB-LL".ToUpper()))
                                {
                                    logicalName =
                                        LOGIClink_PortWrapper.AddDevice(
                                            eArg.DeviceIdentifier.PortName.ToUpper(),
                                            eArg.DeviceIdentifier.SerialNumberBytes);
                                }
                                break;
                        }

                        // Whether a port is cached is set by PortDeviceCacheFilter, separately
                        // from the attach filter. Product types not listed here are never looked
                        // up in the cache.
                        bool useUSBDeviceCacheContainer = false;
                        switch (eArg.DeviceIdentifier.ProductType)
                        {
                            case EProductType.SERIALPORT: if (PortDeviceCacheFilter.COMPorts) { useUSBDeviceCacheContainer = true; } break;
                            case EProductType.USB_SERIALPORT: if (PortDeviceCacheFilter.USBToSerialConverter) { useUSBDeviceCacheContainer = true; } break;
                            case EProductType.LOGICLINK_LIN_TUNNEL: if (PortDeviceCacheFilter.LOGIClinkLIN) { useUSBDeviceCacheContainer = true; } break;
                            case EProductType.LOGICLINK_USB: if (PortDeviceCacheFilter.LOGIClink) { useUSBDeviceCacheContainer = true; } break;
                            case EProductType.BABYLIN_LIN: if (PortDeviceCacheFilter.BabyLIN) { useUSBDeviceCacheContainer = true; } break;
                            case EProductType.USNIFF: if (PortDeviceCacheFilter.USniff) { useUSBDeviceCacheContainer = true; } break;
                            case EProductType.CHANTAL: if (PortDeviceCacheFilter.Chantal) { useUSBDeviceCacheContainer = true; } break;
                        }

                        // A new wrapper is built first and is swapped for the cached one if the
                        // cache holds its upper-case name. A reattached device then gets back the
                        // CommunicationPortWrapper saved when it was removed. The cache entry
                        // stays in place; USBDeviceRemoved replaces it on the next removal.
                        CommunicationPortWrapper p = CommunicationPortWrapper.GetPortWrapper(logicalName, eArg.UsbSerialPort);
                        if (useUSBDeviceCacheContainer)
                        {
                            // The cache is created lazily here and in USBDeviceRemoved, whichever
                            // runs first.
                            if (this.USBDevicePortCache == null) this.USBDevicePortCache = new Dictionary<string, (CommunicationPortWrapper, IPortWrapper)>();
                            if (this.USBDevicePortCache.ContainsKey(p.PortName.ToUpper()))
                            {
                                p = this.USBDevicePortCache[p.PortName.ToUpper()].Item1;
                            }
                        }
                        if (p != null)
                        {
                            // Contains is reached through ?. and yields bool?, hence the explicit
                            // == false. A new name is added and announced through
                            // PortDeviceAttached. A name already in the list has its entry
                            // replaced silently, so a repeated attach for the same port does not
                            // notify subscribers twice.
                            if (PortList?.Contains(p.PortName.ToUpper()) == false)
                            {
                                PortList?.Add(p);
                                ShowAndLogDebugMessage(
                                    "USBDeviceAttached: EVENT: " +
                                    eArg.DeviceIdentifier.PortName,
                                    EDebugLevel.INFORMATION);
                                PortDeviceAttached?.Invoke(this,
                                    new PortDeviceEventArgs(p.PortName, p)
                                );
                            }
                            else
                            {
                                // Replacing by name makes the newest wrapper, cached or fresh, the
                                // one PortList returns from then on.
                                PortList.Remove(p.PortName.ToUpper());
                                PortList?.Add(p);
                            }
                        }
                        // The log line shows both the raw port name and the wrapper's name, which
                        // differ when a LOGIClink wrapper assigned the logical name.
                        this.ShowAndLogDebugMessage(
                                "USBDeviceAttached: " +
                                eArg.DeviceIdentifier.PortName + " / " + p.PortName.ToUpper() +
                                " Product: " +
                                eArg.DeviceIdentifier.Product +
                                " Serial: " + eArg.DeviceIdentifier.SerialNumber,
                                EDebugLevel.INFORMATION);
                    }).Wait(TimeSpan.FromMilliseconds(3500))) // we should never need more
                    {
                        ShowAndLogDebugMessage("USBDeviceAttached: task run time > 3500", EDebugLevel.WARNING);
                    }
                }
                catch (Exception ex)
                {
                    ShowAndLogDebugMessage("USBDeviceAttached()",
                        EDebugLevel.CRITICAL, ex);
                }
            }
        }

        /// <summary>
        /// Uses the same skip rules as USBDeviceAttached, but takes its flags from
        /// PortDeviceRemoveFilter. A device can therefore be tracked on attach yet ignored on
        /// removal, or the other way round.
        /// </summary>
        private void USBDeviceRemoved(object sender, List<GarroVik.Communication.USB.USBClass.USBDeviceEventArgs> e)
        {
            foreach (var eArg in e)
            {
                if (eArg.DeviceIdentifier.PortName.Equals(string.Empty) || eArg.UsbSerialPort == null)
                {
                    continue;
                }
                if (eArg.DeviceIdentifier.Product == ESubType.BABYLIN)
                {
                    if (eArg.DeviceIdentifier.GUID.Equals(new Guid("0100fdd7-be5a-4808-91f5-05002bc60f72")))
                    {
                        // skip this BabyLIN variant - use the baseboard/carrier board CP210X_Console instead
                        continue;
                    }
                }
                switch (eArg.DeviceIdentifier.ProductType)
                {
                    case EProductType.SERIALPORT: if (!PortDeviceRemoveFilter.COMPorts) { continue; } break;
                    case EProductType.USB_SERIALPORT: if (!PortDeviceRemoveFilter.USBToSerialConverter) { continue; } break;
                    case EProductType.LOGICLINK_LIN_TUNNEL: if (!PortDeviceRemoveFilter.LOGIClinkLIN) { continue; } break;
                    case EProductType.LOGICLINK_USB: if (!PortDeviceRemoveFilter.LOGIClink) { continue; } break;
                    case EProductType.BABYLIN_LIN: if (!PortDeviceRemoveFilter.BabyLIN) { continue; } break;
                    case EProductType.USNIFF: if (!PortDeviceRemoveFilter.USniff) { continue; } break;
                    case EProductType.CHANTAL: if (!PortDeviceRemoveFilter.Chantal) { continue; } break;
                }

                try
                {
                    // The wrapper resolved from the port name, serial bytes and serial port is
                    // used only for its name. The object actually removed is the one stored in
                    // PortList.
                    var p = CommunicationPortWrapper.GetPortWrapperFromAddress(eArg.DeviceIdentifier.PortName.ToUpper(),
                            eArg.DeviceIdentifier.SerialNumberBytes, eArg.UsbSerialPort);
                    if (p != null)
                        if (PortList?.Contains(p.PortName.ToUpper()) == true)
                        {
                            // Using the list's own instance means PortDeviceRemoved subscribers
                            // get the same object that was announced on attach, or that replaced
                            // it later.
                            var unloaded_p = PortList.GetItem(p.PortName.ToUpper());
                            bool useUSBDeviceCacheContainer = false;
                            switch (eArg.DeviceIdentifier.ProductType)
                            {
                                case EProductType.SERIALPORT: if (PortDeviceCacheFilter.COMPorts) { useUSBDeviceCacheContainer = true; } break;
                                case EProductType.USB_SERIALPORT: if (PortDeviceCacheFilter.USBToSerialConverter) { useUSBDeviceCacheContainer = true; } break;
                                case EProductType.LOGICLINK_LIN_TUNNEL: if (PortDeviceCacheFilter.LOGIClinkLIN) { useUSBDeviceCacheContainer = true; } break;
                                case EProductType.LOGICLINK_USB: if (PortDeviceCacheFilter.LOGIClink) { useUSBDeviceCacheContainer = true; } break;
                                case EProductType.BABYLIN_LIN: if (PortDeviceCacheFilter.BabyLIN) { useUSBDeviceCacheContainer = true; } break;
                                case EProductType.USNIFF: if (PortDeviceCacheFilter.USniff) { useUSBDeviceCacheContainer = true; } break;
                                case EProductType.CHANTAL: if (PortDeviceCacheFilter.Chantal) { useUSBDeviceCacheContainer = true; } break;
                            }
                            // Any old cache entry under this name is dropped first, because
                            // Dictionary.Add throws on a duplicate key. Example: with COMPorts
                            // caching on, removing COM5 stores cache["COM5"] = (list item, wrapper
                            // for its port type), and the next attach of COM5 picks that item back
                            // up. Only an item that is a CommunicationPortWrapper is cached.
                            if (useUSBDeviceCacheContainer)
                            {
                                if (this.USBDevicePortCache == null) this.USBDevicePortCache = new Dictionary<string, (CommunicationPortWrapper, IPortWrapper)>();
                                if (this.USBDevicePortCache.ContainsKey(p.PortName.ToUpper()))
                                {
                                    this.USBDevicePortCache.Remove(p.PortName.ToUpper());
                                }
                                var cachedPort = unloaded_p as CommunicationPortWrapper;
                                var cachedWrapper = GetPortWrapper(GetPortType(p.PortName.ToUpper()));
                                if (cachedPort != null)
                                {
                                    this.USBDevicePortCache.Add(p.PortName.ToUpper(), (cachedPort, cachedWrapper));
                                }
                            }
                            // Removal and the event happen whether or not the port was cached. The
                            // event carries the list item's own name and object.
                            PortList.Remove(unloaded_p);
                            ShowAndLogDebugMessage(
                                    "USBDeviceRemoved: EVENT: " +
                                    eArg.DeviceIdentifier.PortName,
                                    EDebugLevel.INFORMATION);
                            PortDeviceRemoved?.Invoke(this,
                                new PortDeviceEventArgs(unloaded_p.PortName, unloaded_p)
                                    );
                        }
                    // Written at WARNING level for every removal that passes the filters,
                    // including ones whose port was not in PortList.
                    this.ShowAndLogDebugMessage("USBDeviceRemoved: " + eArg.DeviceIdentifier.PortName + " / " + p.PortName.ToUpper() + " Product: " + eArg.DeviceIdentifier.Product + " Serial: " + eArg.DeviceIdentifier.SerialNumber, EDebugLevel.WARNING);
                }
                catch (Exception ex)
                {
                    ShowAndLogDebugMessage("USBDeviceRemoved()",
                        EDebugLevel.CRITICAL, ex);
                }
            }
        }
        #endregion

        #region Constructor/Destructor

        ~Communication()
        {
            
        }

        #endregion

        #region Methods

        /// <summary>
        /// Reports the result as an SCommunicationError instead of throwing. It returns
        /// ERR_OPEN_PORT_FAILED when oSerial.Open returns but the port is still not open,
        /// ERR_EXCEPTION wrapping any exception thrown, and ERR_NONE on success.
        /// </summary>
        public virtual SCommunicationError Open()
        {

            try
            {
                oSerial.Open();
                if (!oSerial.IsOpen)
                    return new SCommunicationError(ECommunicationError.ERR_OPEN_PORT_FAILED, "Communication\\clsCommunication.cs", "Open", 1276);
            }
            catch (Exception ex)
            {
                ShowAndLogDebugMessage("Open() EXCEPTION while opening port:",
                    EDebugLevel.CRITICAL, ex);
                return new SCommunicationError(ECommunicationError.ERR_EXCEPTION, ex, "Communication\\clsCommunication.cs", "Open", 1283);
            }
            return new SCommunicationError(ECommunicationError.ERR_NONE);
        }



        /// <summary>
        /// Assigns PortName, then hands off to the parameterless Open and returns its result
        /// unchanged.
        /// </summary>
        public virtual SCommunicationError Open(string strPortName)
        {
            this.PortName = strPortName;
            return Open();
        }

        /// <summary>
        /// An exception from oSerial.Close is logged and returned as ERR_EXCEPTION; otherwise the
        /// result is ERR_NONE.
        /// </summary>
        public SCommunicationError Close()
        {

            try
            {
                oSerial.Close();

            }
            catch (Exception ex)
            {
                ShowAndLogDebugMessage("Open() EXCEPTION while closing port:",
                    EDebugLevel.CRITICAL, ex);
                return new SCommunicationError(ECommunicationError.ERR_EXCEPTION, ex, "Communication\\clsCommunication.cs", "Close", 1320);
            }
            return new SCommunicationError(ECommunicationError.ERR_NONE);
        }




        /// <summary>
        /// Asks the XCP on UART, XCP on CAN and XCP on LIN probes in that order and returns the
        /// first answer that is not EDevice.Unknown. No match, or any exception, gives Unknown
        /// rather than None.
        /// </summary>
        public EDevice GetDeviceType(string sDeviceName, string sProductInfo)
        {
            try
            {
                EDevice DeviceID = EDevice.Unknown;
                DeviceID = GetDeviceType(EDeviceClasses.XCPDevices, sDeviceName, sProductInfo);
                if (DeviceID != EDevice.Unknown) return DeviceID;
                DeviceID = GetDeviceType(EDeviceClasses.XCPOnCANDevices, sDeviceName, sProductInfo);
                if (DeviceID != EDevice.Unknown) return DeviceID;
                DeviceID = GetDeviceType(EDeviceClasses.XCPOnLINDevices, sDeviceName, sProductInfo);
                if (DeviceID != EDevice.Unknown) return DeviceID;
            }
            catch (Exception)
            {
                return EDevice.Unknown;
            }

            return EDevice.Unknown;
        }

        /// <summary>
        /// Each case builds a new Unknown…Controlbox on this.SerialPort and calls its
        /// GetDeviceType, passing the box itself as the first argument. Only the three single XCP
        /// flags match a case; any other value, including a combination of flags, returns Unknown.
        /// </summary>
        private EDevice GetDeviceType(EDeviceClasses oDeviceClass, string sDeviceName, string sProductInfo)
        {
            try
            {
                switch (oDeviceClass)
                {
                    case EDeviceClasses.XCPDevices:
                        var oXcpDeviceOnUart = new UnknownXCPOnUARTControlbox(this.SerialPort);
                        return oXcpDeviceOnUart.GetDeviceType(oXcpDeviceOnUart, sDeviceName, sProductInfo);
                    case EDeviceClasses.XCPOnCANDevices:
                        var oXcpDeviceOnCan = new UnknownXCPOnCANControlbox(this.SerialPort);
                        return oXcpDeviceOnCan.GetDeviceType(oXcpDeviceOnCan, sDeviceName, sProductInfo);
                    case EDeviceClasses.XCPOnLINDevices:
                        var oXcpDeviceOnLin = new UnknownXCPOnLINControlbox(this.SerialPort);
                        return oXcpDeviceOnLin.GetDeviceType(oXcpDeviceOnLin, sDeviceName, sProductInfo);
                }
            }
            catch (Exception)
            {
                return EDevice.Unknown;
            }

            return EDevice.Unknown;
        }

        /// <summary>
        /// Detection of connected devices, all device classes.
        /// Returns the found device ID.
        /// The method tries in all available device classes one after one until a device was found or all classes have been checked. 
        /// Returns EDevice.None if no device was found.
        /// </summary> 
        public EDevice GetConnectedDevice()
        {
            // Runs in normal (not fast) mode and discards the bus collision flag.
            bool bBusCollisionDetected;
            return GetConnectedDevice(false, out bBusCollisionDetected);
        }

        /// <summary>
        /// Detection of connected devices, all device classes, with user selectable detection speed.
        /// Returns the found device ID.
        /// The method tries in all available device classes one after one until a device was found or all classes have been checked. 
        /// Returns EDevice.None if no device was found.
        /// </summary> 
        /// <param name="bFastMode">Detection mode, if first test for LOGIC-Xx, CBFx, CBxx is done.
        /// For DORTERIO, PDP, PS only a wakeup pulse is sent and the Rx-buffer is checked for errors.
        /// For XCP and LIN-Direct the wakeup is done and a SYNCH is sent.</param>
        public EDevice GetConnectedDevice(bool bFastMode)
        {
            // Discards the bus collision flag and passes bFastMode through.
            bool bBusCollisionDetected;
            return GetConnectedDevice(bFastMode, out bBusCollisionDetected);
        }

        /// <summary>
        /// Detection of connected devices, all device classes, with user selectable detection speed.
        /// Returns the found device ID.
        /// The method tries in all available device classes one after one until a device was found or all classes have been checked. 
        /// Returns EDevice.None if no device was found.
        /// </summary> 
        /// <param name="bFastMode">Detection mode, if first test for LOGIC-Xx, CBFx, CBxx is done.
        /// For DORTERIO, PDP, PS only a wakeup pulse is sent and the Rx-buffer is checked for errors.
        /// For XCP and LIN-Direct the wakeup is done and a SYNCH is sent.</param>
        /// <param name="bBusCollisionDetected">Returns true if duplicate XCP on CAN or XCP on LIN addresses were detected.</param>
        public EDevice GetConnectedDevice(bool bFastMode, out bool bBusCollisionDetected)
        {
            // Probes nine classes one call at a time: XCP, XCP on CAN, XCP on LIN, CBXx, LogicX,
            // DORTERIO handset, PDP handset, power supply and LOGIClink. TestDevices and
            // PDPAccessoryDevices are only reached through the per-class overload.
            EDevice DeviceID = EDevice.None;
            bBusCollisionDetected = false;

            // With the port closed, PORT_CLOSED is reported and no class is probed.
            if (!oSerial.IsOpen)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            // The collision flag is not checked after this call; in the per-class overload only
            // the XCP on CAN and XCP on LIN branches set it.
            DeviceID = GetConnectedDevice(EDeviceClasses.XCPDevices, bFastMode, out bBusCollisionDetected);
            if (DeviceID != EDevice.None) return DeviceID;

            DeviceID = GetConnectedDevice(EDeviceClasses.XCPOnCANDevices, bFastMode, out bBusCollisionDetected);
            // A collision ends the whole search before the DeviceID check, so devices further down
            // the order are never probed.
            if (bBusCollisionDetected)
                return EDevice.None;

            if (DeviceID != EDevice.None) return DeviceID;

            DeviceID = GetConnectedDevice(EDeviceClasses.XCPOnLINDevices, bFastMode, out bBusCollisionDetected);
            if (bBusCollisionDetected)
                return EDevice.None;

            if (DeviceID != EDevice.None) return DeviceID;

            // Each per-class call resets the collision flag to false, so after a normal search the
            // out value reflects only the last class probed.
            DeviceID = GetConnectedDevice(EDeviceClasses.CBXxDevices, bFastMode, out bBusCollisionDetected);
            if (DeviceID != EDevice.None) return DeviceID;

            DeviceID = GetConnectedDevice(EDeviceClasses.LogicXDevices, bFastMode, out bBusCollisionDetected);
            if (DeviceID != EDevice.None) return DeviceID;

            DeviceID = GetConnectedDevice(EDeviceClasses.DORTERIOHandsetDevices, bFastMode, out bBusCollisionDetected);
            if (DeviceID != EDevice.None) return DeviceID;

            DeviceID = GetConnectedDevice(EDeviceClasses.PDPHandsetDevices, bFastMode, out bBusCollisionDetected);
            if (DeviceID != EDevice.None) return DeviceID;

            DeviceID = GetConnectedDevice(EDeviceClasses.PowerSupply, bFastMode, out bBusCollisionDetected);
            if (DeviceID != EDevice.None) return DeviceID;

            DeviceID = GetConnectedDevice(EDeviceClasses.LOGIClink, bFastMode, out bBusCollisionDetected);
            if (DeviceID != EDevice.None) return DeviceID;

            return EDevice.None;
        }

        /// <summary>
        /// Detection of connected devices, with user seletectable device class and detection speed. 
        /// Returns the device ID of the found device.
        /// The method tries in sequence of all selected device classes until a device was found or all selected classes have been checked.
        /// Returns EDevice.None if no device was found.
        /// </summary>
        /// <param name="oDeviceClass">Device class.</param>
        /// <param name="bFastMode">[optional] Detection mode, if first test for LOGIC-Xx, CBFx, CBxx is done. 
        /// For DORTERIO, PDP, PS only a wakeup pulse is sent and the Rx-buffer is checked for errors.
        /// For XCP and LIN-Direct the wakeup is done and a SYNCH is sent.</param>
        /// <param name="bBusCollisionDetected">[optional] Returns true if duplicate XCP on CAN or XCP on LIN addresses were detected</param>
        public EDevice GetConnectedDevice(EDeviceClasses oDeviceClass, [Optional][DefaultParameterValue(false)] bool bFastMode, [Optional][DefaultParameterValue(false)] out bool bBusCollisionDetected)
        {
            // oDeviceClass may combine several flags, and each probe runs only while DeviceId is
            // still None. The order is XCP, XCP on CAN, LogicX, CBXx, Test, DORTERIO, PDP handset,
            // PDP accessory, power supply, LOGIClink, and XCP on LIN last. Example:
            // XCPOnCANDevices | PowerSupply with nothing on CAN returns None from the CAN probe,
            // then runs the power supply probe.
            EDevice DeviceId = EDevice.None;
            bBusCollisionDetected = false;

            // ControlBoxes is reset to a single default ControlBox before the port-open check, so
            // every call, even one that finds nothing, starts from that placeholder list.
            ControlBoxes = new List<ControlBox> { new ControlBox() };

            if (!oSerial.IsOpen)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            if (oDeviceClass.HasFlag(EDeviceClasses.XCPDevices))
            {
                DeviceId = GetConnectedXCPDevice(bFastMode);
            }

            // XCP devices take precedence over other devices
            if (DeviceId == EDevice.None && oDeviceClass.HasFlag(EDeviceClasses.XCPOnCANDevices))
            {
                // A duplicate RX or TX address, or a changing slave count, counts as a bus
                // collision and skips every remaining class. Unlike the LIN branch, no
                // BUS_COLLISION update is sent here.
                EMultiDeviceErrors eDriverResult = EMultiDeviceErrors.NONE;
                DeviceId = GetConnectedXCPOnCANDevice(out eDriverResult, bFastMode);
                if (eDriverResult == EMultiDeviceErrors.DUPLICATE_RX_ADDRESS_ERROR ||
                    eDriverResult == EMultiDeviceErrors.DUPLICATE_TX_ADDRESS_ERROR ||
                    eDriverResult == EMultiDeviceErrors.DIFFERENT_NUMBER_OF_SLAVES_DETECTED)
                {
                    bBusCollisionDetected = true;
                    return EDevice.None;
                }
            }
            if (DeviceId == EDevice.None && oDeviceClass.HasFlag(EDeviceClasses.LogicXDevices))
            {
                DeviceId = GetConnectedLogicXDevice();
            }
            if (DeviceId == EDevice.None && oDeviceClass.HasFlag(EDeviceClasses.CBXxDevices))
            {
                DeviceId = GetConnectedCBXXDevice();
            }
            if (DeviceId == EDevice.None && oDeviceClass.HasFlag(EDeviceClasses.TestDevices))
            {
                DeviceId = GetConnectedTestDevice();
            }
            if (DeviceId == EDevice.None && oDeviceClass.HasFlag(EDeviceClasses.DORTERIOHandsetDevices))
            {
                DeviceId = GetConnectedDORTERIOHandsetDevice();
            }
            if (DeviceId == EDevice.None && oDeviceClass.HasFlag(EDeviceClasses.PDPHandsetDevices))
            {
                // The PDP driver result is not checked; only the returned device ID matters here.
                EMultiDeviceErrors eDriverResult;
                DeviceId = GetConnectedPDPHandsetDevice(out eDriverResult);
            }
            if (DeviceId == EDevice.None && oDeviceClass.HasFlag(EDeviceClasses.PDPAccessoryDevices))
            {
                EMultiDeviceErrors eDriverResult;
                DeviceId = GetConnectedPDPAccessoryDevices(out eDriverResult);
            }
            if (DeviceId == EDevice.None && oDeviceClass.HasFlag(EDeviceClasses.PowerSupply))
            {
                DeviceId = GetConnectedPowerSupplyDevice();
            }
            // When Disable_LL is set, the LOGIClink probe is skipped even if its flag is
            // requested.
            if (!Disable_LL && DeviceId == EDevice.None && oDeviceClass.HasFlag(EDeviceClasses.LOGIClink))
            {
                DeviceId = GetConnectedLOGIClinkDevice();
            }
            // Probed last. A duplicate node address or a changing slave count sends BUS_COLLISION
            // tagged "XCP LIN", sets the flag and returns None.
            if (DeviceId == EDevice.None && oDeviceClass.HasFlag(EDeviceClasses.XCPOnLINDevices))
            {
                var res = EMultiDeviceErrors.NONE;
                DeviceId = GetConnectedXCPonLINDevice(bFastMode, out res);
                if (res == EMultiDeviceErrors.DUPLICATE_NODE_ADDRESS_ERROR ||
                    res == EMultiDeviceErrors.DIFFERENT_NUMBER_OF_SLAVES_DETECTED)
                {
                    UpdateCommInfo(ECommInfoUpdate.BUS_COLLISION, "XCP LIN", "");
                    bBusCollisionDetected = true;
                    return EDevice.None;
                }
            }

            // If no requested class matched, this is still EDevice.None.
            return DeviceId;
        }

        #endregion

        /// <summary>
        /// Clears the device list and resets it to initial 'unknown' state.
        /// </summary>
        public void ClearDeviceList(EDeviceTypes type)
        {
            // Each flag resets its own list: CONTROLBOX gives one default ControlBox, and
            // BOOTLOADER gives one UnknownBootloader bound to oSerial. Passing both resets both
            // lists; passing neither changes nothing.
            if (type.HasFlag(EDeviceTypes.CONTROLBOX))
            {
                ControlBoxes = new List<ControlBox> { new ControlBox() };
            }

            if (type.HasFlag(EDeviceTypes.BOOTLOADER))
            {
                BootloaderList = new List<IBootloader> { new UnknownBootloader(oSerial) };
            }
        }
    }
}
