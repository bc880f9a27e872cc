/*
 * Finds serial and adapter ports on the machine and probes them for a bootloader, as part of the
 * Communication class. COM ports come from WMI queries matched against SerialPort.GetPortNames and
 * are keyed by the number after "COM", so they come out in numeric order; they are re-sorted with
 * NaturalComparer when SortedPortNames is set. Ports reported by the LOGIClink, BabyLIN, Chantal
 * and USniff wrappers are appended after any COM entry they duplicate is dropped.
 * DetectCommunicationPorts stores the result in the shared PortList and wraps each name with USB
 * data from the lazily built USBClass. The bootloader search closes any open port, reconfigures
 * the shared SerialPort and opens each candidate in turn; it reopens the earlier port only when
 * nothing is found.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.IO.Ports;

using GarroVik.Communication.Base;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;

using GarroVik.Communication.Utilities;

using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.DataTypes;
using GarroVik.Communication.Wrapper.LogicLink;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.Communication.Wrapper.PortList;


using GarroVik.Communication.USB;


namespace GarroVik.Communication
{
    public partial class Communication : IDeviceDetection
    {
        #region PortDetection

        /// <summary>
        /// Method to find a bootloader supporting device. It is modifying the serialport and baudrate settings!
        /// </summary>
        /// <param name="oLimit2DeviceClass">Only for Limit2 Bootloaders.</param>
        /// <returns>Name of the port, if device is found</returns>
        public string GetComPortOfConnectedXCPBootloader(out StructBootloaderInfo oBootloaderVersion, EBootloaderClasses oLimit2DeviceClass = EBootloaderClasses.LD__R8C_STM32_FM4_STM8 | EBootloaderClasses.LD_CAN__FM3)
        {
            // Seeded with an empty list so the finally block below can read it even when the
            // search throws before assigning its out argument.
            List<StructBootloaderInfo> lstBootloaderVersion = new List<StructBootloaderInfo>();
            // Set up front so the out value is assigned on every path; it keeps this default when
            // no bootloader reports version data.
            oBootloaderVersion = new StructBootloaderInfo(true);
            try
            {
                // Delegates to the general search with every port as a candidate; the callee fills
                // lstBootloaderVersion through the out argument.
                return this.GetComPortOfConnectedBootloader(oLimit2DeviceClass, out lstBootloaderVersion);
            }
            finally
            {
                // Runs whether the search returns or throws; only the first entry of a found list
                // is passed out, and a null list compares false here, so the default stays.
                if (lstBootloaderVersion?.Count > 0)
                {
                    oBootloaderVersion = lstBootloaderVersion[0];
                }
            }
        } // public string GetComPortOfConnectedXCPBootloader(out StructBootloaderInfo oBootloaderVersion, EBootloaderClasses oLimit2DeviceClass = ( EBootloaderClasses.LD__R8C_STM32_FM4_STM8 | EBootloaderClasses.LD_CAN__FM3 ))

        /// <summary>
        /// Method to find a bootloader supporting device. It is modifying the serialport and baudrate settings!
        /// </summary>
        /// <param name="oLimit2DeviceClass">Only for Limit2 Bootloaders.</param>
        /// <returns>Name of the port, if device is found</returns>
        public string GetComPortOfConnectedXCPBootloader(out List<StructBootloaderInfo> lstBootloaderVersion, EBootloaderClasses oLimit2DeviceClass = EBootloaderClasses.LD__R8C_STM32_FM4_STM8 | EBootloaderClasses.LD_CAN__FM3)
        {
            // Same search as the first overload, but the caller gets every StructBootloaderInfo
            // gathered from BootloaderList rather than just the first.
            return this.GetComPortOfConnectedBootloader(oLimit2DeviceClass, out lstBootloaderVersion);
        } // public string GetComPortOfConnectedXCPBootloader(out List<StructBootloaderInfo> lstBootloaderVersion, EBootloaderClasses oLimit2DeviceClass = ( EBootloaderClasses.LD__R8C_STM32_FM4_STM8 | EBootloaderClasses.LD_CAN__FM3 ))

        /// <summary>
        /// Method to find a bootloader supporting device. It is modifying the serialport and baudrate settings!
        /// </summary>
        /// <param name="oLimit2DeviceClass">Only for Limit2 Bootloaders.</param>
        /// <returns>Name of the port, if device is found</returns>
        public string GetComPortOfConnectedXCPBootloader(out StructBootloaderInfo oBootloaderVersion, string sComPort, EBootloaderClasses oLimit2DeviceClass = EBootloaderClasses.LD__R8C_STM32_FM4_STM8 | EBootloaderClasses.LD_CAN__FM3)
        {
            List<StructBootloaderInfo> lstBootloaderVersion = new List<StructBootloaderInfo>();
            oBootloaderVersion = new StructBootloaderInfo(true);
            try
            {
                // Probes only sComPort; an empty or null name makes the callee fall back to all
                // port names.
                return this.GetComPortOfConnectedBootloader(oLimit2DeviceClass, out lstBootloaderVersion, sComPort);
            }
            finally
            {
                // As in the first overload, the first entry is copied out even when the probe
                // throws.
                if (lstBootloaderVersion?.Count > 0)
                {
                    oBootloaderVersion = lstBootloaderVersion[0];
                }
            }
        } // public string GetComPortOfConnectedXCPBootloader(out StructBootloaderInfo oBootloaderVersion, string sComPort, EBootloaderClasses oLimit2DeviceClass = ( EBootloaderClasses.LD__R8C_STM32_FM4_STM8 | EBootloaderClasses.LD_CAN__FM3 ))

        /// <summary>
        /// Method to find a bootloader supporting device. It is modifying the serialport and baudrate settings!
        /// </summary>
        /// <param name="oLimit2DeviceClass">Only for Limit2 Bootloaders.</param>
        /// <returns>Name of the port, if device is found</returns>
        public string GetComPortOfConnectedXCPBootloader(out List<StructBootloaderInfo> lstBootloaderVersion, string sComPort, EBootloaderClasses oLimit2DeviceClass = EBootloaderClasses.LD__R8C_STM32_FM4_STM8 | EBootloaderClasses.LD_CAN__FM3)
        {
            // Probes only sComPort; an empty or null name widens the search to every name from
            // SerialPort.GetPortNames.
            return this.GetComPortOfConnectedBootloader(oLimit2DeviceClass, out lstBootloaderVersion, sComPort);
        } // public string GetComPortOfConnectedXCPBootloader(out List<StructBootloaderInfo> lstBootloaderVersion, string sComPort, EBootloaderClasses oLimit2DeviceClass = ( EBootloaderClasses.LD__R8C_STM32_FM4_STM8 | EBootloaderClasses.LD_CAN__FM3 ))

        /// <summary>
        /// Method to find a bootloader supporting device. It is modifying the serialport and baudrate settings!
        /// </summary>
        /// <param name="oBootloaderType">Which device class to search for.</param>
        /// <param name="lstBootloaderVersion">Found bootloader device informations.</param>
        /// <param name="sComPort">Use given COM port name.</param>
        /// <returns>Name of the port, if device is found</returns>
        public string GetComPortOfConnectedBootloader(EBootloaderClasses oBootloaderType, out List<StructBootloaderInfo> lstBootloaderVersion, string sComPort = "", bool bFullRangeScan = false)
        {
            // Starts as success and is overwritten by each Open result; only IsError of that
            // result decides whether a candidate is skipped.
            SCommunicationError oLastError = new SCommunicationError(ECommunicationError.SUCCESSFUL, "Communication\\clsCommunication.cs", nameof(GetComPortOfConnectedBootloader));

            string[] saSerialPorts;

            // Stays empty when no port was open on entry, and then nothing is reopened after the
            // scan.
            string sTmpPortNameToReopen = "";

            // The shared SerialPort is closed first so each candidate can be opened with the probe
            // settings below. Its name is kept for the restore step after the loop, and a failing
            // Close is swallowed.
            if (this.SerialPort.IsOpen)
            {
                sTmpPortNameToReopen = this.SerialPort.PortName;

                try
                {
                    this.SerialPort.Close();
                }
                catch (Exception ex)
                {
                    // ignore
                }
            } // if (this.SerialPort.IsOpen)

            // Assigned before any probing, so the caller gets a non-null list that is empty when
            // no port answers.
            lstBootloaderVersion = new List<StructBootloaderInfo>();

            // A null or empty sComPort scans every name the SerialPort wrapper lists; otherwise
            // the given port is the only candidate.
            if (string.IsNullOrEmpty(sComPort))
            {
                saSerialPorts = this.SerialPort.GetPortNames();
            }
            else
            {
                saSerialPorts = new string[] { sComPort };
            }

            // Fixed probe settings of 115200 baud, 8 data bits, no parity and one stop bit are
            // applied once before the loop and left in place afterwards.
            this.SerialPort.BaudRate = 115200;
            this.SerialPort.Parity = Parity.None;
            this.SerialPort.DataBits = 8;
            this.SerialPort.StopBits = StopBits.One;

            // 500 ms read and write timeouts bound how long a silent port can stall each probe.
            this.SerialPort.ReadTimeout = 500;
            this.SerialPort.WriteTimeout = 500;

            // Ports are tried in list order and the first one whose bootloader is alive wins;
            // later ports are not probed.
            for (int i = 0; i < saSerialPorts.Length; i++)
            {
                try
                {
                    // An Open that reports an error, such as a busy or missing port, moves on to
                    // the next name without probing.
                    oLastError = this.Open(saSerialPorts[i]);

                    if (oLastError.IsError)
                    {
                        continue;
                    } // if ( oLastError.IsError )

                    // Classifies what answers on this port, limited to the requested bootloader
                    // classes, with all device classifications allowed.
                    EBootloaderClasses oConnectedBootloaderClass = this.GetConnectedBootloader(oBootloaderType, false, EDeviceClassifications.ALL);

                    // A result with no bits set, or Unknown, means no matching bootloader
                    // answered, so the next port is tried.
                    if (((uint)oConnectedBootloaderClass == 0) || (oConnectedBootloaderClass == EBootloaderClasses.Unknown))
                    {
                        continue;
                    }

                    // Liveness is read while the port is still open, before Close below; a device
                    // that is classified but not alive does not stop the scan.
                    bool bIsBootloaderAlive = this.Bootloader.IsAlive();

                    // The version info of every entry in BootloaderList is copied before the port
                    // closes.
                    List<StructBootloaderInfo> lstBL = new List<StructBootloaderInfo>();
                    this.BootloaderList.ForEach(o =>
                    {
                        lstBL.Add(o.BootloaderVersionInfo);
                    });

                    // The port is closed whether or not the device is alive. A successful search
                    // therefore returns with the serial port closed, and the port that was open on
                    // entry is not reopened.
                    this.Close();

                    // only return if isAlive = true
                    if (bIsBootloaderAlive)
                    {
                        // Only here does the out list receive data; for a classified device that
                        // is not alive, the gathered list is dropped.
                        lstBootloaderVersion = lstBL;

                        return saSerialPorts[i];
                    } // if ( bIsBootloaderAlive )
                }
                catch (Exception ex)
                {
                    // Any exception while probing closes the port, ignoring a second failure, and
                    // the loop goes on to the next candidate.
                    try
                    {
                        this.Close();
                    }
                    catch ( Exception e )
                    {
                        // ignore
                    }

                    // ignore
                }
            } // for (int i = 0; i < saSerialPorts.Length; i++)

            // Reached only when no candidate answered; the port open on entry is reopened by name,
            // and an Open failure is ignored.
            if (!string.IsNullOrEmpty(sTmpPortNameToReopen))
            {
                try
                {
                    oLastError = this.Open(sTmpPortNameToReopen);
                }
                catch ( Exception ex )
                {
                    // ignore
                }
            } // if ( !string.IsNullOrEmpty( sTmpPortNameToReopen ) )

            // An empty string signals that no bootloader was found; the out list is then empty.
            return "";
        } // public string GetComPortOfConnectedBootloader(EBootloaderClasses oBootloaderType, out List<StructBootloaderInfo> lstBootloaderVersion, string sComPort = "", bool bFullRangeScan = false)

        /// <summary>
        /// Built on first read: the new USBClass gets this class's attach and remove handlers and
        /// registers for device change notifications, and later reads reuse that instance.
        /// </summary>
        protected GarroVik.Communication.USB.USBClass USBClass
        {
            get
            {
                if (this.oUSBClass == null)
                {
                    this.oUSBClass = new GarroVik.Communication.USB.USBClass();
                    this.oUSBClass.USBDeviceAttached += new GarroVik.Communication.USB.USBClass.USBDeviceEventHandler(this.USBDeviceAttached);
                    this.oUSBClass.USBDeviceRemoved += new GarroVik.Communication.USB.USBClass.USBDeviceEventHandler(this.USBDeviceRemoved);
                    this.oUSBClass.RegisterForDeviceChange(true);
                }

                return this.oUSBClass;
            }
            set
            {
                // Stores the value as given; setting null makes the next read build and register a
                // fresh instance.
                this.oUSBClass = value;
            }
        }

        /// <summary>
        /// gets the available COM ports using query for WMI data. This will avoid exception for non Com devices in SerIO property page
        /// </summary>
        /// <param name="slCOMPortHandler">List of found ports</param>
        /// <returns></returns>
        public static string[] GetAvailableUSBToSerialCOMPorts(out SortedList<string, string> slCOMPortHandler)
        {
            // Keyed by the number after COM, so values come out in numeric order: COM12, with key
            // 12, follows COM3, with key 3.
            SortedList<int, string> liSortedPortList = new SortedList<int, string>();
            slCOMPortHandler = new SortedList<string, string>();
            try
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED, "USB2Serial", "");

                // Names the OS currently reports; only WMI entities whose name ends with one of
                // these in parentheses are kept.
                string[] saComPorts = System.IO.Ports.SerialPort.GetPortNames();

                // Lists Plug and Play entities of one device class GUID; filtering by USB and by
                // port name happens in the loop below.
                System.Management.ManagementObjectSearcher ManObjReturn = new System.Management.ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'");

                foreach (System.Management.ManagementObject ManObj in ManObjReturn.Get())
                {
                    // Upper-cased so that the USB test and the suffix test below ignore case.
                    string name = ManObj["Name"].ToString().ToUpper();

                    if (name.Contains("USB"))
                    {
                        foreach (string s in saComPorts)
                        {
                            // For a name such as USB SERIAL PORT (COM7) and the port COM7, the
                            // suffix matches: key 7 is stored with COM7 and the PNP device ID is
                            // recorded under COM7. The break stops after the first matching port
                            // for this entity.
                            if (name.EndsWith(string.Format("({0})", s.ToUpper())))
                            {
                                // Remove(0, 3) drops the COM prefix. A non-numeric rest or a
                                // number already added throws, the catch below logs it, and the
                                // entries added before it are kept.
                                liSortedPortList.Add(Convert.ToInt32(s.Remove(0, 3)), s);
                                if (slCOMPortHandler != null)
                                    slCOMPortHandler.Add(s, ManObj["PNPDeviceID"].ToString());
                                break;
                            }
                        }
                    }
                }
            }
            catch (System.Management.ManagementException WMIEx)
            {
                // WMI failures are logged as critical and the method goes on with whatever was
                // collected, possibly nothing.
                Communication.ShowAndLogDebugMessageStatic("An ManagementException error occurred while querying for WMI data", EDebugLevel.CRITICAL, null, WMIEx);
            }
            catch (Exception e)
            {
                Communication.ShowAndLogDebugMessageStatic("General error occurred while querying for WMI data", EDebugLevel.CRITICAL, null, e);
            }

            List<string> lstAvailableCOMPorts = new List<string>();
            List<string> sortedPortNames = new List<string>(liSortedPortList.Values);
            try
            {
                // The list is already in numeric order; with SortedPortNames set it is re-sorted
                // with NaturalComparer, and a failing sort restores the numeric order.
                if (Communication.SortedPortNames) sortedPortNames.Sort(new NaturalComparer<string>());
            }
            catch (Exception e)
            {
                sortedPortNames = new List<string>(liSortedPortList.Values);
            }

            lstAvailableCOMPorts.AddRange(sortedPortNames);

            return lstAvailableCOMPorts.ToArray();
        } // public static string[] GetAvailableUSBToSerialCOMPorts(out SortedList<string, string> slCOMPortHandler)

        /// <summary>
        /// gets the LOGIClinkPortsDisplayable with a format that is used for display
        /// </summary>
        /// <returns>String array of found Ports</returns>
        private static string[] GetLOGIClinkPortsDisplayable()
        {
            try
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED, "LL", "");

                // Display names come straight from the LOGIClink port wrapper; this method does
                // not check Disable_LL, but both callers in this file do.
                List<string> lstLOGIClinkPortsDisplayable = LOGIClink_PortWrapper.GetLOGIClinkPortsDisplayable();

                try
                {
                    if (Communication.SortedPortNames) lstLOGIClinkPortsDisplayable.Sort(new NaturalComparer<string>());
                }
                catch (Exception e)
                {
                    // A throwing sort is answered by querying the wrapper again, so the result is
                    // then in the wrapper's own order.
                    lstLOGIClinkPortsDisplayable = LOGIClink_PortWrapper.GetLOGIClinkPortsDisplayable();
                }

                return lstLOGIClinkPortsDisplayable.ToArray();
            }
            catch (Exception ex)
            {
                // ignore
            }

            // Reached only when the wrapper call throws, so callers get an empty array rather than
            // null.
            return new string[] { };
        } // private static string [] GetLOGIClinkPortsDisplayable()

        /// <summary>
        /// gets the LOGIClink LIN Ports with a format that is used for display
        /// </summary>
        /// <returns>String array of found Ports</returns>
        private static string[] GetLOGIClinkLINPortsDisplayable()
        {
            // Disable_LL returns an empty array before the tunnel wrapper is touched.
            if (Communication.Disable_LL)
            {
                return new string[] { };
            }

            try
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED, "LL LIN", "");

                List<string> lstLOGIClinkPortsDisplayable = LOGIClink_TunnelWrapper.GetLOGIClinkLINPortsDisplayable();

                try
                {
                    if (Communication.SortedPortNames) lstLOGIClinkPortsDisplayable.Sort(new NaturalComparer<string>());
                }
                catch (Exception e)
                {
                    // As with the plain LOGIClink list, a failed sort falls back to a fresh,
                    // unsorted query.
                    lstLOGIClinkPortsDisplayable = LOGIClink_TunnelWrapper.GetLOGIClinkLINPortsDisplayable();
                }

                return lstLOGIClinkPortsDisplayable.ToArray();
            }
            catch (Exception ex)
            {
                // ignore
            }

            return new string[] { };
        } // private static string [] GetLOGIClinkLINPortsDisplayable()

        /// <summary>
        /// Follows the same pattern as the LOGIClink helpers: query the BabyLIN wrapper, sort on
        /// request, query again if the sort fails, and return an empty array if anything else
        /// throws.
        /// </summary>
        private static string[] GetBabyLINPorts()
        {
            try
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED, "BabyLIN", "");

                List<string> lstLOGIClinkPortsDisplayable = BabyLINII_DirectMode_PortWrapper.GetBabyLINPorts();

                try
                {
                    if (Communication.SortedPortNames) lstLOGIClinkPortsDisplayable.Sort(new NaturalComparer<string>());
                }
                catch (Exception e)
                {
                    lstLOGIClinkPortsDisplayable = BabyLINII_DirectMode_PortWrapper.GetBabyLINPorts();
                }

                return lstLOGIClinkPortsDisplayable.ToArray();
            }
            catch (Exception ex)
            {
                // ignore
            }

            return new string[] { };
        } // private static string [] GetBabyLINPorts()

        /// <summary>
        /// Follows the same pattern for the Chantal wrapper; its names are later matched against
        /// COM entries by stripping DMS-PCIA.
        /// </summary>
        private static string[] GetChantalPorts()
        {
            try
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED, "Chantal", "");

                List<string> lstLOGIClinkPortsDisplayable = ChantalPortWrapper.GetChantalPorts();

                try
                {
                    if (Communication.SortedPortNames) lstLOGIClinkPortsDisplayable.Sort(new NaturalComparer<string>());
                }
                catch (Exception e)
                {
                    lstLOGIClinkPortsDisplayable = ChantalPortWrapper.GetChantalPorts();
                }

                return lstLOGIClinkPortsDisplayable.ToArray();
            }
            catch (Exception ex)
            {
                // ignore
            }

            return new string[] { };
        } // private static string [] GetChantalPorts()

        /// <summary>
        /// Follows the same pattern for the USniff wrapper; its names are later matched against COM
        /// entries by stripping USNIFF.
        /// </summary>
        private static string[] GetUSniffPorts()
        {
            try
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED, "Usniff", "");
                List<string> lstUSniffPortsDisplayable = UsniffPortWrapper.GetUSniffPorts();
                try
                {
                    if (Communication.SortedPortNames) lstUSniffPortsDisplayable.Sort(new NaturalComparer<string>());
                }
                catch (Exception ex)
                {
                    lstUSniffPortsDisplayable = UsniffPortWrapper.GetUSniffPorts();
                }
                return lstUSniffPortsDisplayable.ToArray();
            }
            catch (Exception ex)
            {
                // do nothing.
            }
            return new string[] { };
        }

        /// <summary>
        /// gets the available communication ports
        /// </summary>
        /// <returns>PortList containing the found ports</returns>
        public GarroVik.Communication.Wrapper.Base.PortList DetectCommunicationPorts(EPortDetectionMethod detectionMethod)
        {
            // Uses SPortFilter(true) as the filter for the full overload below.
            return this.DetectCommunicationPorts(detectionMethod, new GarroVik.Communication.Wrapper.Base.DataTypes.SPortFilter(true));
        } // public PortList DetectCommunicationPorts(EPortDetectionMethod detectionMethod)

        public GarroVik.Communication.Wrapper.Base.PortList DetectCommunicationPorts(EPortDetectionMethod detectionMethod, GarroVik.Communication.Wrapper.Base.DataTypes.SPortFilter portFilter)
        {
            // saComPorts and slCOMPortHandler start empty; the SerialPort_PortNames branch leaves
            // the PNP map empty.
            string[] saComPorts = new string[0];
            SortedList<string, string> slCOMPortHandler = new SortedList<string, string>();
            // Replaced with an empty list up front, so ports from an earlier detection never
            // survive into this result.
            this.PortList = new GarroVik.Communication.Wrapper.Base.PortList();

            switch (detectionMethod)
            {
                // WMI_PnPEntity and any unlisted value share one helper; SerialPort_PortNames
                // takes the raw OS names without WMI, without the filter and without the adapter
                // families.
                case EPortDetectionMethod.WMI_PnPEntity:
                    saComPorts = Communication.GetAvailableCOMPorts(portFilter, out slCOMPortHandler);
                    break;
                case EPortDetectionMethod.WMI_SerialPort:
                    saComPorts = Communication.GetAvailableCOMPortsSerialPortMethod(portFilter, out slCOMPortHandler);
                    break;
                case EPortDetectionMethod.SerialPort_PortNames:
                    saComPorts = System.IO.Ports.SerialPort.GetPortNames();
                    break;
                default:
                    saComPorts = Communication.GetAvailableCOMPorts(portFilter, out slCOMPortHandler);
                    break;
            } // switch ( detectionMethod )

            List<UsbSerialPort> lstAvailableUsbSerialPorts = new List<UsbSerialPort>();
            // Reading USBClass may create and register it on first use; if that or USBPorts
            // throws, the USB list stays empty and ports are wrapped without USB data.
            try
            {
                this.PortList = new GarroVik.Communication.Wrapper.Base.PortList();
                USBClass oUSBClass = this.USBClass;
                lstAvailableUsbSerialPorts = oUSBClass.USBPorts.ToList();
            }
            catch (Exception ex)
            {
                // ignore
            }

            // Each name becomes a port wrapper through CommunicationPortWrapper.GetPortWrapper,
            // which receives the USB serial ports and the name-to-PNP-ID map for its lookups.
            this.PortList.AddRange(saComPorts.Select(o => CommunicationPortWrapper.GetPortWrapper(o, lstAvailableUsbSerialPorts, slCOMPortHandler)));

            this.ShowAndLogDebugMessage("DetectCommunicationPorts() ports:", EDebugLevel.INFORMATION);

            // Logs each entry at information level after the header line.
            foreach ( string port in this.PortList )
            {
                this.ShowAndLogDebugMessage(port, EDebugLevel.INFORMATION);
            }

            // Returns the same instance that is stored in PortList.
            return this.PortList;
        } // public PortList DetectCommunicationPorts(EPortDetectionMethod detectionMethod, SPortFilter portFilter)


        public static string[] GetAvailableCOMPorts(EPortDetectionMethod detectionMethod)
        {
            return Communication.GetAvailableCOMPorts(detectionMethod,
                                                       new GarroVik.Communication.Wrapper.Base.DataTypes.SPortFilter(true));
        }

        /// <summary>
        /// Static counterpart of the switch in DetectCommunicationPorts that returns only names;
        /// the PNP map filled by the helpers is discarded.
        /// </summary>
        public static string[] GetAvailableCOMPorts(EPortDetectionMethod detectionMethod, GarroVik.Communication.Wrapper.Base.DataTypes.SPortFilter portFilter)
        {
            SortedList<string, string> slCOMPortHandler;

            switch (detectionMethod)
            {
                case EPortDetectionMethod.WMI_PnPEntity:
                    return Communication.GetAvailableCOMPorts(portFilter, out slCOMPortHandler);
                case EPortDetectionMethod.WMI_SerialPort:
                    return Communication.GetAvailableCOMPortsSerialPortMethod(portFilter, out slCOMPortHandler);
                case EPortDetectionMethod.SerialPort_PortNames:
                    return System.IO.Ports.SerialPort.GetPortNames();
                default:
                    return Communication.GetAvailableCOMPorts(portFilter, out slCOMPortHandler);
            } // switch ( detectionMethod )
        } // public static string[] GetAvailableCOMPorts(EPortDetectionMethod detectionMethod)

        /// <summary>
        /// gets the available COM ports using Win32_PnPEntity WMI data.
        /// </summary>
        /// <returns></returns>
        public static string[] GetAvailableCOMPorts()
        {
            SortedList<string, string> slCOMPortHandler;
            // Uses SPortFilter(true) and drops the PNP map.
            return Communication.GetAvailableCOMPorts(new GarroVik.Communication.Wrapper.Base.DataTypes.SPortFilter(true), out slCOMPortHandler);
        }

        /// <summary>
        /// gets the available COM ports using Win32_SerialPort WMI data.
        /// </summary>
        /// <param name="slCOMPortHandler">List of found ports</param>
        /// <returns></returns>
        private static string[] GetAvailableCOMPorts(GarroVik.Communication.Wrapper.Base.DataTypes.SPortFilter portFilter, out SortedList<string, string> slCOMPortHandler)
        {
            // Start time for the COM timing message, which is written only when the COM block
            // runs.
            System.DateTime startComPortDetectionTime = System.DateTime.Now;

            SortedList<int, string> liSortedPortList = new SortedList<int, string>();
            string portVal = "";

            List<string> lstChantal = new List<string>();
            List<string> lstBabyLIN = new List<string>();
            List<string> lstUSniff = new List<string>();

            List<string> lstLOGIClinkPortsDisplayable = new List<string>();
            List<string> lstLOGIClinkLINPortsDisplayable = new List<string>();

            List<string> sortedPortNames = new List<string>();
            List<string> tmpLst = new List<string>();

            slCOMPortHandler = new SortedList<string, string>();

            // With COMPorts off, only the adapter families below contribute and no timing message
            // is logged.
            if (portFilter.COMPorts)
            {
                try
                {
                    UpdateCommInfo(ECommInfoUpdate.PORT_DETECTION, "COM", "");

                    // Queries Win32_SerialPort in root\CIMV2, excluding devices whose PNP ID
                    // matches fixed patterns. Bluetooth (BTHENUM) and VSNETCOMPLUS ports are
                    // excluded only when their filter flag is false.
                    System.Management.ManagementObjectSearcher ManObjReturn = new System.Management.ManagementObjectSearcher(@"root\CIMV2",
                        "SELECT * FROM Win32_SerialPort "
                        + "WHERE NOT PNPDeviceID LIKE \"USB\\\\VIC_10C4%\" "
                        + "AND NOT PNPDeviceID LIKE \"%VID_2E77\\\\PID_B00B\" "
                        + "AND NOT PNPDeviceID LIKE \"%VID_2E77\\\\PID_1337\"" +
                        (portFilter.BluetoothVirtualCOMPorts ? "" : " AND NOT PNPDeviceID LIKE \"%BTHENUM%\"") + // => Bluetooth Virtual ports
                        (portFilter.NetComVirtualCOMPorts ? "" : " AND NOT PNPDeviceID LIKE \"%VSNETCOMPLUS%\"")
                    );

                    foreach (System.Management.ManagementObject ManObj in ManObjReturn.Get())
                    {
                        // DeviceID holds the port name; COM4, for example, is stored under key 4
                        // with its PNP ID. A duplicate number or a non-numeric suffix throws and
                        // is logged by the general catch, which ends the loop early, but the
                        // converter merge below still runs.
                        portVal = ManObj["DeviceID"].ToString();

                        liSortedPortList.Add(Convert.ToInt32(portVal.Remove(0, 3)), portVal);
                        if (slCOMPortHandler != null)
                            slCOMPortHandler.Add(portVal, ManObj["PNPDeviceID"].ToString());
                    }
                }
                catch (System.Management.ManagementException WMIEx)
                {
                    Communication.ShowAndLogDebugMessageStatic("An ManagementException error occurred while querying for WMI data", EDebugLevel.CRITICAL, null, WMIEx);
                }
                catch (Exception e)
                {
                    Communication.ShowAndLogDebugMessageStatic("General error occurred while querying for WMI data", EDebugLevel.CRITICAL, null, e);
                }

                // Converters found by the USB PnP query are merged in. A port number not yet
                // listed is added, and PNP IDs are added only for names not already mapped, so the
                // Win32_SerialPort entry wins on a clash.
                if (portFilter.USBToSerialConverter)
                {
                    // Additional list of USB to serial converters.
                    SortedList<string, string> USBSerialConverter = new SortedList<string, string>();

                    foreach (var port in GetAvailableUSBToSerialCOMPorts(out USBSerialConverter))
                    {
                        int i = Convert.ToInt32(port.Remove(0, 3));
                        if (!liSortedPortList.ContainsKey(i))
                            liSortedPortList.Add(i, port);
                    }

                    if (slCOMPortHandler != null)
                        foreach (string key in USBSerialConverter.Keys)
                            if (!slCOMPortHandler.ContainsKey(key))
                                slCOMPortHandler.Add(key, USBSerialConverter[key]);
                }

                // The duration covers the Win32_SerialPort query and the converter merge, not the
                // adapter wrappers below.
                System.DateTime stopComPortDetectionTime = System.DateTime.Now;
                System.TimeSpan duration = stopComPortDetectionTime.Subtract(startComPortDetectionTime);

                Communication.ShowAndLogDebugMessageStatic("Timing COM WMI [ms]: " + duration.TotalMilliseconds.ToString(), EDebugLevel.INFORMATION);

                // now that serial ports are get, apply the sorted port comparator.
                if (Communication.SortedPortNames)
                {
                    // SortedPortNames selects NaturalComparer order; otherwise the numeric key
                    // order of liSortedPortList is kept.
                    sortedPortNames.AddRange(Communication.SortPortNamesNaturally(liSortedPortList.Values).ToArray());
                }
                else
                {
                    sortedPortNames.AddRange(liSortedPortList.Values);
                }
            } // if ( portFilter.COMPorts )

            // Disable_LL hides both LOGIClink lists, whatever the filter says.
            if (!Communication.Disable_LL)
            {
                if (portFilter.LOGIClink)
                    lstLOGIClinkPortsDisplayable.AddRange(Communication.GetLOGIClinkPortsDisplayable());

                if (portFilter.LOGIClinkLIN)
                    lstLOGIClinkLINPortsDisplayable.AddRange(Communication.GetLOGIClinkLINPortsDisplayable());
            }

            if (portFilter.BabyLIN)
            {
                lstBabyLIN.AddRange(GetBabyLINPorts());

                // USBXpress LIN drivers also export serial ports "VSPE COM28LIN" - So Baby LIN has double count
                // remove the matching COM port if BabyLIN is found
                foreach (string strTmp1 in lstBabyLIN)
                {
                    // Strips LIN from the adapter name and looks for a COM entry that is COM plus
                    // exactly the rest. For a name like 28LIN, the rest 28 matches COM28 but not
                    // COM128, whose length 6 differs from 2 + 3.
                    string sTmpNumber = strTmp1.Replace("LIN", string.Empty);
                    List<string> findList = sortedPortNames.FindAll(
                    delegate (string str)
                    {
                        return (str.EndsWith(sTmpNumber) && (str.StartsWith("COM") && (str.Length == sTmpNumber.Length + "COM".Length)));
                    });

                    // The entry is removed only when exactly one matches, so an adapter with no
                    // COM twin leaves the list untouched.
                    if (findList.Count == 1)
                    {
                        sortedPortNames.Remove(findList[0]);
                    }
                }
            }

            if (portFilter.Chantal)
            {
                lstChantal.AddRange(GetChantalPorts());

                // remove the matching COM port if Chantal is found
                foreach (string strTmp1 in lstChantal)
                {
                    // Applies the same twin removal with DMS-PCIA stripped, so a Chantal port
                    // hides its matching COM entry.
                    string sTmpNumber = strTmp1.Replace("DMS-PCIA", string.Empty);
                    List<string> findList = sortedPortNames.FindAll(
                        delegate (string str)
                        {
                            return (str.EndsWith(sTmpNumber) && (str.StartsWith("COM") && (str.Length == sTmpNumber.Length + "COM".Length)));
                        });

                    if (findList.Count == 1)
                    {
                        sortedPortNames.Remove(findList[0]);
                    }
                }
            }

            if (portFilter.USniff)
            {
                lstUSniff.AddRange(GetUSniffPorts());

                // USBXpress LIN drivers also export serial ports "VSPE COM28USNIFF" - So USniff has double count
                // remove the matching COM port if USniff is found
                foreach (string strTmp1 in lstUSniff)
                {
                    // Applies the same twin removal with USNIFF stripped.
                    string sTmpNumber = strTmp1.Replace("USNIFF", string.Empty);
                    List<string> findList = sortedPortNames.FindAll(
                        delegate (string str)
                        {
                            return (str.EndsWith(sTmpNumber) && (str.StartsWith("COM") && (str.Length == sTmpNumber.Length + "COM".Length)));
                        });

                    if (findList.Count == 1)
                    {
                        sortedPortNames.Remove(findList[0]);
                    }
                }
            }

            // Output order is COM ports, then BabyLIN, Chantal, USniff, LOGIClink LIN and finally
            // LOGIClink.
            tmpLst.AddRange(sortedPortNames);
            tmpLst.AddRange(lstBabyLIN);
            tmpLst.AddRange(lstChantal);
            tmpLst.AddRange(lstUSniff);
            tmpLst.AddRange(lstLOGIClinkLINPortsDisplayable);
            tmpLst.AddRange(lstLOGIClinkPortsDisplayable);

            return tmpLst.ToArray();
        } // private static string[] GetAvailableCOMPorts()

        /// <summary>
        /// gets the available COM ports system.io.ports.serialport method using WMI queries, also other DLL wrappers we durectly export as a serial port. e.c. USniff
        /// </summary>
        /// <param name="slCOMPortHandler">List of found ports</param>
        /// <returns></returns>
        private static string[] GetAvailableCOMPortsSerialPortMethod(out SortedList<string, string> slCOMPortHandler)
        {
            // Uses SPortFilter(true) for the full overload below.
            return Communication.GetAvailableCOMPortsSerialPortMethod(new GarroVik.Communication.Wrapper.Base.DataTypes.SPortFilter(true), out slCOMPortHandler);
        }

        /// <summary>
        /// gets the available COM ports system.io.ports.serialport method using WMI queries, also other DLL wrappers we durectly export as a serial port. e.c. USniff
        /// </summary>
        /// <param name="slCOMPortHandler">List of found ports</param>
        /// <returns></returns>
        private static string[] GetAvailableCOMPortsSerialPortMethod(GarroVik.Communication.Wrapper.Base.DataTypes.SPortFilter portFilter, out SortedList<string, string> slCOMPortHandler)
        {
            string[] saTmpAvPorts;

            List<string> lstAvailableCOMPorts = new List<string>();
            List<string> lstCOM = new List<string>();
            List<string> lstUSBCOM = new List<string>();
            List<string> lstLOGIClinkLINPortsDisplayable = new List<string>();
            List<string> lstChantal = new List<string>();
            List<string> lstBabyLINPorts = new List<string>();
            List<string> lstUSniffPorts = new List<string>();

            System.DateTime startComPortDetectionTime = System.DateTime.Now;

            // Filled for every matched port. This method has no try block, so a WMI error, a
            // non-numeric suffix or a port name matched by two entities throws to the caller.
            slCOMPortHandler = new SortedList<string, string>();

            UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED, "COM", "");

            if (portFilter.COMPorts)
            {
                SortedList<int, string> liSortedPortList = new SortedList<int, string>();

                // The OS port names are the reference; WMI entities only contribute names that
                // appear here.
                saTmpAvPorts = System.IO.Ports.SerialPort.GetPortNames();

                // Reads Plug and Play entities of one device class GUID with the same PNP ID
                // exclusions and the same Bluetooth and VSNETCOMPLUS switches as the
                // Win32_SerialPort query.
                System.Management.ManagementObjectSearcher ManObjReturn = new System.Management.ManagementObjectSearcher("SELECT * FROM Win32_PnPEntity "
                                                                  + "WHERE ClassGuid=\"{4D36E978-E325-11CE-BFC1-08002BE10318}\" "
                                                                  + "AND NOT PNPDeviceID LIKE \"USB\\\\VIC_10C4%\" "
                                                                  + "AND NOT PNPDeviceID LIKE \"%VID_2E77\\\\PID_B00B\" "
                                                                  + "AND NOT PNPDeviceID LIKE \"%VID_2E77\\\\PID_1337\"" +
                                                                  (portFilter.BluetoothVirtualCOMPorts ? "" : " AND NOT PNPDeviceID LIKE \"%BTHENUM%\"") + // => Bluetooth Virtual ports
                                                                  (portFilter.NetComVirtualCOMPorts ? "" : " AND NOT PNPDeviceID LIKE \"%VSNETCOMPLUS%\"")
                    );

                foreach (System.Management.ManagementObject ManObj in ManObjReturn.Get())
                {
                    string name = ManObj["Name"].ToString();

                    foreach (string s in saTmpAvPorts)
                    {
                        // The suffix match is case-sensitive here; a port number seen before is
                        // not added to liSortedPortList again.
                        if (name.EndsWith(string.Format("({0})", s)))
                        {
                            int id = Convert.ToInt32(s.Remove(0, 3));
                            if (!liSortedPortList.ContainsKey(id))
                                liSortedPortList.Add(id, s);
                            slCOMPortHandler.Add(s, ManObj["PNPDeviceID"].ToString());
                        }
                    }
                }

                // The same choice between natural and numeric order as in GetAvailableCOMPorts.
                if (Communication.SortedPortNames)
                {
                    lstCOM.AddRange(Communication.SortPortNamesNaturally(liSortedPortList.Values).ToArray());
                }
                else
                {
                    lstCOM.AddRange(liSortedPortList.Values);
                }
            }

            // LOGIClink ports go into lstUSBCOM, which is appended last.
            if (!Communication.Disable_LL)
            {
                if (portFilter.LOGIClink)
                    lstUSBCOM.AddRange(Communication.GetLOGIClinkPortsDisplayable());

                if (portFilter.LOGIClinkLIN)
                    lstLOGIClinkLINPortsDisplayable.AddRange(Communication.GetLOGIClinkLINPortsDisplayable());
            }

            if (portFilter.BabyLIN)
            {
                lstBabyLINPorts.AddRange(GetBabyLINPorts());

                // USBXpress LIN drivers also export serial ports "VSPE COM28LIN" - So Baby LIN has double count
                // remove the matching COM port if BabyLIN is found
                foreach (string strTmp1 in lstBabyLINPorts)
                {
                    // Applies the same twin removal as GetAvailableCOMPorts, to lstCOM: LIN is
                    // stripped and a single COM entry of matching number and length is dropped.
                    string sTmpNumber = strTmp1.Replace("LIN", "");
                    List<string> findList = lstCOM.FindAll(
                    delegate (string str)
                    {
                        return (str.EndsWith(sTmpNumber) && (str.StartsWith("COM") && (str.Length == sTmpNumber.Length + "COM".Length)));
                    });

                    if (findList.Count == 1)
                    {
                        lstCOM.Remove(findList[0]);
                    }
                }
            }

            if (portFilter.Chantal)
            {
                lstChantal.AddRange(GetChantalPorts());

                // remove the matching COM port if Chantal is found
                foreach (string strTmp1 in lstChantal)
                {
                    // Drops the COM twin of each Chantal port, found by stripping DMS-PCIA.
                    string sTmpNumber = strTmp1.Replace("DMS-PCIA", string.Empty);
                    List<string> findList = lstCOM.FindAll(
                        delegate (string str)
                        {
                            return (str.EndsWith(sTmpNumber) && (str.StartsWith("COM") && (str.Length == sTmpNumber.Length + "COM".Length)));
                        });

                    if (findList.Count == 1)
                    {
                        lstCOM.Remove(findList[0]);
                    }
                }
            }

            if (portFilter.USniff)
            {
                lstUSniffPorts.AddRange(GetUSniffPorts());

                // USBXpress LIN drivers also export serial ports "VSPE COM28USNIFF" - So USniff has double count
                // remove the matching COM port if USniff is found
                foreach (string strTmp1 in lstUSniffPorts)
                {
                    // Drops the COM twin of each USniff port, found by stripping USNIFF.
                    string sTmpNumber = strTmp1.Replace("USNIFF", string.Empty);
                    List<string> findList = lstCOM.FindAll(
                    delegate (string str)
                    {
                        return (str.EndsWith(sTmpNumber) && (str.StartsWith("COM") && (str.Length == sTmpNumber.Length + "COM".Length)));
                    });

                    if (findList.Count == 1)
                    {
                        lstCOM.Remove(findList[0]);
                    }
                }
            }

            // Timing here spans the whole method, including the adapter wrapper queries.
            System.DateTime stopComPortDetectionTime = System.DateTime.Now;
            System.TimeSpan duration = stopComPortDetectionTime.Subtract(startComPortDetectionTime);

            Communication.ShowAndLogDebugMessageStatic("Timing COM SerPort [ms]: " + duration.TotalMilliseconds.ToString(), EDebugLevel.INFORMATION);

            // Output order matches the other helper: COM ports, BabyLIN, Chantal, USniff,
            // LOGIClink LIN, then the LOGIClink ports held in lstUSBCOM.
            lstAvailableCOMPorts.AddRange(lstCOM);
            lstAvailableCOMPorts.AddRange(lstBabyLINPorts);
            lstAvailableCOMPorts.AddRange(lstChantal);
            lstAvailableCOMPorts.AddRange(lstUSniffPorts);
            lstAvailableCOMPorts.AddRange(lstLOGIClinkLINPortsDisplayable);
            lstAvailableCOMPorts.AddRange(lstUSBCOM);

            return lstAvailableCOMPorts.ToArray();
        } // private static string[] GetAvailableCOMPortsSerialPortMethod()

        /// <summary>
        /// gets the available COM ports friendly names drivers using system.io.ports.serialport method using WMI queries, also other DLL wrappers we durectly export as a serial port. e.c. USniff
        /// </summary>
        /// <returns></returns>
        private static Dictionary<string, string> GetSerialFriendlyNamesForSerialPortMethod()
        {

            string[] saTmpAvPorts;
            Dictionary<string, string> comNames = new Dictionary<string, string>();

            UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED, "COM", "");

            saTmpAvPorts = System.IO.Ports.SerialPort.GetPortNames();

            // Maps each OS port name to the full WMI Name of the Plug and Play entity that ends
            // with that port in parentheses; COM3, for example, maps to a name ending in (COM3).
            System.Management.ManagementObjectSearcher ManObjReturn = new System.Management.ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'");

            foreach (System.Management.ManagementObject ManObj in ManObjReturn.Get())
            {
                string name = (string)ManObj["Name"];
                foreach (string s in saTmpAvPorts)
                {
                    if (name.EndsWith(string.Format("({0})", s)))
                    {
                        // Dictionary.Add throws when two entities end with the same port; there is
                        // no catch here, so that and any WMI error reach the caller.
                        comNames.Add(s, name);
                    }
                }
            }
            return comNames;
        }  //  private static Dictionary<string, string> GetSerialFriendlyNamesForSerialPortMethod()
           /// <summary>
           /// Sorts a list of port names.
           /// </summary>
           /// <param name="lstPorts">List of ports to be sorted</param>
           /// <returns>List of sorted port names.</returns>
        private static List<string> SortPortNamesNaturally(IList<string> lstPorts)
        {
            // Sorts a copy, so the caller's list is never reordered; if NaturalComparer throws, a
            // fresh copy in input order is returned.
            List<string> sortedPortNames = new List<string>(lstPorts);
            try
            {
                sortedPortNames.Sort(new NaturalComparer<string>());
            }
            catch (Exception e)
            {
                sortedPortNames = new List<string>(lstPorts);
            }

            return sortedPortNames;
        } // private static List<string> SortPortNamesNaturally( IList<string> lstPorts )

        #endregion
    }
}
