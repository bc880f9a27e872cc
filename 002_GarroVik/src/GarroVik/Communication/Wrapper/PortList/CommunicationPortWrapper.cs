/*
 * Resolves a port name, plus USB serial port data where available, into a wrapper that carries a
 * display name, a unique identifier and the underlying IPort in Tag. The name prefix picks the
 * branch. LOGIClink names ("USB-LL", "LIN-LL") are matched against a USB serial number. "LIN",
 * "DMS-PCIA" and "USNIFF" names are matched on the COM number they stand for. Plain COM names may
 * be renamed from the USB product type. Any branch that finds nothing, or throws, ends in the same
 * fallback: a PlainCOMPort under the upper-cased name. The resulting wrappers then compare and
 * sort by their unique identifier.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarroVik.Communication.USB;
using GarroVik.Communication.Wrapper.LogicLink;
using GarroVik.Communication.Wrapper.LIN;

namespace GarroVik.Communication.Wrapper.PortList
{
    /// <summary>
    /// Besides IPort, this class compares through its UniqueIdentifier, both against another
    /// wrapper and against a raw string, using the culture-sensitive string.CompareTo.
    /// </summary>
    public class CommunicationPortWrapper : IPort, IComparable<string>, IComparer<string>, IComparable
    {
        private string sPortName = "";
        /// <summary>
        /// An empty value here makes UniqueIdentifier report PortName instead.
        /// </summary>
        private string sUniqueIdentifier = "";

        /// <summary>
        /// Holds the wrapped IPort (a UsbSerialPort or PlainCOMPort from the factories); PortType
        /// reads it, so anything that is not an IPort yields SERIAL.
        /// </summary>
        public object Tag { get; set; }

        /// <summary>
        /// Leaves Tag null, so PortType of such a wrapper is always SERIAL.
        /// </summary>
        internal CommunicationPortWrapper(string sPortName, string sUniqueIdentifier)
        {
            this.sPortName = sPortName;
            this.sUniqueIdentifier = sUniqueIdentifier;
        }

        internal CommunicationPortWrapper(string sPortName, string sUniqueIdentifier, IPort oPort)
        {
            this.sPortName = sPortName;
            this.sUniqueIdentifier = sUniqueIdentifier;
            this.Tag = oPort;
        }

        /// <summary>
        /// Method returns the IPort instance, using a PortName and a specific usbPort object
        /// </summary>
        /// <param name="portName"></param>
        /// <param name="usbPort"></param>
        /// <returns></returns>
        public static CommunicationPortWrapper GetPortWrapperFromAddress(string portName, byte[] portAddress, UsbSerialPort usbPort)
        {
            // Stays null unless a branch below matches; the fallback at the end then supplies a
            // PlainCOMPort wrapper, so the method never returns null.
            CommunicationPortWrapper foundPort = null;

            // The "LIN-LL" test must come before the plain "LIN" branch, because every "LIN-LL"
            // name also starts with "LIN".
            if (portName.ToUpper().StartsWith("USB-LL".ToUpper()) || portName.ToUpper().StartsWith("LIN-LL".ToUpper()))
            {

                string trimmedPortName = portName;
                string newID = "";
                string newDeviceName = "";
                if (portName.ToUpper().StartsWith("LIN-LL".ToUpper()))
                {
                    // Unlike GetPortWrapper, the device name and hex ID are derived with the extra
                    // portAddress bytes, and the derived name replaces the passed-in one.
                    trimmedPortName = LOGIClink_TunnelWrapper.GetDeviceName(portName, portAddress);
                    newID = LOGIClink_TunnelWrapper.GetDeviceAddressAsHex(trimmedPortName);
                    // The unique identifier is the upper-case prefix followed by the parsed form
                    // of the hex ID.
                    newDeviceName = "LIN-LL".ToUpper() + LOGIClink_PortWrapper.GetParsedAddress(newID);
                }
                else if (portName.ToUpper().StartsWith("USB-LL".ToUpper()))
                {
                    trimmedPortName = LOGIClink_PortWrapper.GetDeviceName(portName, portAddress);
                    newID = LOGIClink_PortWrapper.GetDeviceAddressAsHex(trimmedPortName);
                    newDeviceName = "USB-LL".ToUpper() + LOGIClink_PortWrapper.GetParsedAddress(newID);
                }
                else
                {
                    newDeviceName = portName;
                }

                // The null-conditional gives null when usbPort is null, which does not equal true,
                // so no wrapper is built and the PlainCOMPort fallback applies.
                if (usbPort?.SerialNumber.Equals(newID) == true)
                {
                    foundPort = new CommunicationPortWrapper(trimmedPortName, newDeviceName, usbPort);
                }
            }
            else if (portName.ToUpper().StartsWith("LIN".ToUpper()))
            {
                // Here the USB port is taken as given; its name is not compared with portName.
                if (usbPort != null)
                {
                    foundPort = new CommunicationPortWrapper(portName.ToUpper(), portName.ToUpper(), usbPort);
                }
            }
            else if (portName.ToUpper().StartsWith("DMS-PCIA".ToUpper()) || portName.ToUpper().StartsWith("USNIFF".ToUpper()))
            {
                if (usbPort != null)
                {
                    foundPort = new CommunicationPortWrapper(portName.ToUpper(), portName.ToUpper(), usbPort);
                }
            }
            else
            {
                try
                {

                    if (usbPort != null)
                    {
                        // Renames a COM name after the product behind the USB port, for example
                        // "com3" with a BABYLIN product becomes "LIN3"; Replace changes every
                        // "COM" in the upper-cased name.
                        if (usbPort.Product == ESubType.BABYLIN)
                        {
                            portName = portName.ToUpper().Replace("COM", "LIN");
                        }
                        else
                        if (usbPort.Product == ESubType.CHANTAL)
                        {
                            portName = portName.ToUpper().Replace("COM", "DMS-PCIA");
                        }
                        else
                        if (usbPort.Product == ESubType.USNIFF)
                        {
                            portName = portName.ToUpper().Replace("COM", "USNIFF");
                        }
                        // Other product types keep the upper-cased COM name as both name and
                        // identifier.
                        foundPort = new CommunicationPortWrapper(portName.ToUpper(), portName.ToUpper(), usbPort);
                    }
                }
                catch (Exception e)
                {
                    foundPort = null;
                }

            }
            // Reached when no branch matched, when usbPort was null, or after a caught exception;
            // the name used is whatever portName holds at this point.
            if (foundPort == null)
            {
                foundPort = new CommunicationPortWrapper(portName.ToUpper(), portName.ToUpper(), new PlainCOMPort(portName.ToUpper()));
            }
            return foundPort;
        }

        /// <summary>
        /// Method returns the IPort instance, using a single known USBSerialPort
        /// </summary>
        /// <param name="portName"></param>
        /// <param name="usbPort"></param>
        /// <returns></returns>
        public static CommunicationPortWrapper GetPortWrapper(string portName, UsbSerialPort usbPort)
        {
            // Wraps the single port in a list and passes an empty registry lookup, so the
            // duplicate-name disambiguation in the overload never applies. A null usbPort becomes
            // a null list entry.
            return GetPortWrapper(portName, new List<UsbSerialPort>() { usbPort }, new SortedList<string, string>());
        }

        /// <summary>
        /// Method returns the IPort instance, also using a List of known USBSerialPorts
        /// </summary>
        /// <param name="portName"></param>
        /// <param name="usbPorts"></param>
        /// <returns></returns>
        public static CommunicationPortWrapper GetPortWrapper(string portName, List<UsbSerialPort> usbPorts, SortedList<string, string> liSortedPortList)
        {
            CommunicationPortWrapper foundPort = null;
            if (portName.ToUpper().StartsWith("USB-LL".ToUpper()) || portName.ToUpper().StartsWith("LIN-LL".ToUpper()))
            {
                string newID = "";
                string newDeviceName = "";
                if (portName.ToUpper().StartsWith("LIN-LL".ToUpper()))
                {
                    // Here the hex ID is taken from portName itself, without an address.
                    newID = LOGIClink_TunnelWrapper.GetDeviceAddressAsHex(portName);
                    newDeviceName = "LIN-LL".ToUpper() + LOGIClink_PortWrapper.GetParsedAddress(newID);
                }
                else if (portName.ToUpper().StartsWith("USB-LL".ToUpper()))
                {
                    newID = LOGIClink_PortWrapper.GetDeviceAddressAsHex(portName);
                    newDeviceName = "USB-LL".ToUpper() + LOGIClink_PortWrapper.GetParsedAddress(newID);
                }
                else
                {
                    newDeviceName = portName;
                }

                // Takes the first port whose serial number equals the derived ID; with no such
                // port, foundPort stays null.
                foreach (IPort iPort in usbPorts)
                {

                    if (iPort is UsbSerialPort usbPort)
                    {
                        if (usbPort.SerialNumber.Equals(newID) == true)
                        {
                            // Both branches end with portName as the wrapper's name, since the
                            // first is taken only when the port's name equals it exactly
                            // (case-sensitive).
                            if (usbPort.PortName.Equals(portName))
                            {
                                foundPort = new CommunicationPortWrapper(usbPort.PortName, newDeviceName, iPort);
                                break;
                            }
                            else
                            {
                                foundPort = new CommunicationPortWrapper(portName, newDeviceName, iPort);
                                break;
                            }
                        }
                    }
                }
            }
            else if (portName.ToUpper().StartsWith("LIN".ToUpper()))
            {
                try
                {
                    // Maps the LIN name back to the COM name it stands for, for example "lin4"
                    // becomes "LIN4" and then "COM4", and compares ignoring case. With no match,
                    // First throws, the catch clears foundPort and the fallback applies; a null
                    // list entry also throws here.
                    var usbPort = usbPorts.
                        Where(t => t.PortName.Trim().ToUpper().Equals(portName.Trim().ToUpper().Replace("LIN".ToUpper(), "COM".ToUpper()), StringComparison.InvariantCultureIgnoreCase)).First();
                    if (usbPort != null)
                    {
                        foundPort = new CommunicationPortWrapper(portName.ToUpper(), portName.ToUpper(), usbPort);
                    }
                }
                catch (Exception e)
                {
                    foundPort = null;
                }
            }
            else
            if (portName.ToUpper().StartsWith("DMS-PCIA".ToUpper()) || portName.ToUpper().StartsWith("USNIFF".ToUpper()))
            {
                // Holds the prefix that is swapped back to "COM" when looking up the port, the
                // same way as in the LIN branch.
                string sPrefix = "";
                if (portName.ToUpper().StartsWith("DMS-PCIA".ToUpper()))
                {
                    sPrefix = "DMS-PCIA".ToUpper();
                }
                else if (portName.ToUpper().StartsWith("USNIFF".ToUpper()))
                {
                    sPrefix = "USNIFF".ToUpper();
                }
                try
                {
                    var usbPort = usbPorts.
                       Where(t => t.PortName.Trim().ToUpper().Equals(portName.Trim().ToUpper().Replace(sPrefix, "COM".ToUpper()), StringComparison.InvariantCultureIgnoreCase)).First();
                    if (usbPort != null)
                    {
                        foundPort = new CommunicationPortWrapper(portName.ToUpper(), portName.ToUpper(), usbPort);
                    }
                }
                catch (Exception e)
                {
                    foundPort = null;
                }

            }
            else
            {
                try
                {
                    // This is a deferred query, so Count and First below each run the filter over
                    // usbPorts again.
                    var lstPort = usbPorts.
                        Where(t => t.PortName.Trim().ToUpper().Equals(portName.Trim().ToUpper(), StringComparison.InvariantCultureIgnoreCase));


                    if (lstPort.Count() > 0)
                    {
                        UsbSerialPort usbPort = lstPort.First();

                        // When several USB ports report the same COM name, the registry name
                        // recorded for that name is used to pick one by vendor ID. This needs a
                        // liSortedPortList entry for the name.
                        if ((lstPort.Count() > 1) && (liSortedPortList?.ContainsKey(usbPort.PortName) == true))
                        {
                            string sRegistryName = liSortedPortList[usbPort.PortName];
                            if (UsbSerialPort.GetSerialNumberFromRegistryName(sRegistryName, out string sSerialNumber, out string sVID, out string sPID))
                            {
                                // Throws if no port has that VID; the catch then sends the call to
                                // the PlainCOMPort fallback.
                                usbPort = lstPort.First(x => x.VID.Equals(sVID));
                            }

                        }

                        if (usbPort != null)
                        {
                            // Applies the same product-based COM renaming as
                            // GetPortWrapperFromAddress.
                            if (usbPort.Product == ESubType.BABYLIN)
                            {
                                portName = portName.ToUpper().Replace("COM", "LIN");
                            }
                            else
                            if (usbPort.Product == ESubType.CHANTAL)
                            {
                                portName = portName.ToUpper().Replace("COM", "DMS-PCIA");
                            }else
                            if (usbPort.Product == ESubType.USNIFF)
                            {
                                portName = portName.ToUpper().Replace("COM", "USNIFF");
                            }
                            foundPort = new CommunicationPortWrapper(portName.ToUpper(), portName.ToUpper(), usbPort);
                        }
                    }
                }
                catch (Exception e)
                {
                    foundPort = null;
                }

            }
            if (foundPort == null)
            {
                foundPort = new CommunicationPortWrapper(portName.ToUpper(), portName.ToUpper(), new PlainCOMPort(portName.ToUpper()));
            }
            return foundPort;

        }

        #region IPort Members

        public string PortName
        {
            get
            {
                return this.sPortName;
            }
        }

        public string UniqueIdentifier
        {
            get
            {

                // Falls back to PortName for wrappers built with an empty identifier, so an
                // identifier is available for comparison and display.
                if (this.sUniqueIdentifier.Equals(string.Empty))
                {
                    return this.PortName;
                }
                else
                {
                    return this.sUniqueIdentifier;
                }
            }
        }

        public EPortType PortType
        {
            get
            {
                // Delegates to the wrapped port's own type; a null Tag, or a Tag that is not an
                // IPort, reports SERIAL.
                if (this.Tag != null)
                {
                    IPort oPort = this.Tag as IPort;
                    if (oPort != null)
                    {
                        return oPort.PortType;
                    }
                }
                return EPortType.SERIAL;
            }
        }

        public int CompareTo(object obj)
        {
            // Only an object of exactly this type is compared; subclasses and all other objects
            // compare as equal (0).
            if (obj.GetType() == typeof(CommunicationPortWrapper))
            {
                return this.Compare(this.UniqueIdentifier,
                    ((CommunicationPortWrapper)obj).UniqueIdentifier);
            }
            return 0;
        }

        public int CompareTo(string other)
        {
            return Compare(this.UniqueIdentifier, other);
        }

        /// <summary>
        /// Uses culture-sensitive ordering, so "COM10" sorts before "COM2" here, unlike the numeric
        /// ordering in PortTypeComparer.
        /// </summary>
        public int Compare(string x, string y)
        {
            return x.CompareTo(y);
        }

        public string ToFullString()
        {
            // For a PlainCOMPort wrapper named COM3, this gives something like "SERIAL: COM3
            // COM3", assuming that port reports SERIAL.
            return this.PortType.ToString() + ": " + this.PortName.ToString() + " " + this.UniqueIdentifier.ToString();
        }

        #endregion IPort Members

        public override string ToString()
        {
            // Returns only the name, which is also the text that PortTypeComparer sorts on when it
            // receives objects.
            return this.PortName.ToString();
        }

    }
}
