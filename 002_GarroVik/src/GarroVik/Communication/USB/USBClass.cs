/*
 * Keeps the last list of serial port names and reports the difference when asked. The list comes
 * from SerialPort.GetPortNames, with each name wrapped as a UsbSerialPort of product UNKNOWN. A
 * device-change message, forwarded only after RegisterForDeviceChange(true), or a direct call to
 * Refresh compares a fresh list with the stored one. It raises USBDeviceAttached for new names and
 * USBDeviceRemoved for vanished ones, with one list per event.
 */
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Linq;
using System.Windows.Forms;

namespace GarroVik.Communication.USB
{
    /// <summary>
    /// USB hot-plug watcher of the Communication class: lists the serial ports on USB devices and raises
    /// USBDeviceAttached / USBDeviceRemoved. The device-change notifications reach it through
    /// ProcessWindowsMessage (WM_DEVICECHANGE); Refresh() compares the port names with the last list,
    /// so a caller without a message loop (Mono) can poll it.
    /// </summary>
    public class USBClass : IProcessWindowsMessage, IDisposable
    {
        private const int WM_DEVICECHANGE = 0x0219;
        private const int DBT_DEVICEARRIVAL = 0x8000;
        private const int DBT_DEVICEREMOVECOMPLETE = 0x8004;

        public delegate void USBDeviceEventHandler(object sender, List<USBDeviceEventArgs> e);

        public event USBDeviceEventHandler USBDeviceAttached;
        public event USBDeviceEventHandler USBDeviceRemoved;

        /// <summary>
        /// This is the snapshot that Refresh compares against. The constructor and the USBPorts
        /// getter both overwrite it.
        /// </summary>
        private List<UsbSerialPort> lstPorts = new List<UsbSerialPort>();
        private bool bRegistered;

        /// <summary>What is known of one device that came or went.</summary>
        public class DeviceIdentifier
        {
            public string PortName { get; set; } = string.Empty;
            public ESubType Product { get; set; } = ESubType.UNKNOWN;
            public EProductType ProductType { get; set; } = EProductType.UNKNOWN;
            public Guid GUID { get; set; } = Guid.Empty;
            public string SerialNumber { get; set; } = string.Empty;
            public byte[] SerialNumberBytes { get; set; } = new byte[0];
        }

        public class USBDeviceEventArgs : EventArgs
        {
            public USBDeviceEventArgs(DeviceIdentifier oDeviceIdentifier, UsbSerialPort oUsbSerialPort)
            {
                this.DeviceIdentifier = oDeviceIdentifier;
                this.UsbSerialPort = oUsbSerialPort;
            }
            public DeviceIdentifier DeviceIdentifier { get; }
            public UsbSerialPort UsbSerialPort { get; }
        }

        public USBClass()
        {
            // Ports present at construction form the baseline and never raise USBDeviceAttached.
            this.lstPorts = ReadPorts();
        }

        /// <summary>The serial ports seen at the last look.</summary>
        public IEnumerable<UsbSerialPort> USBPorts
        {
            get
            {
                // Reading this property re-reads and stores the ports, so a newly appeared port
                // gets no event. For example, if COM7 is plugged in, USBPorts is read and Refresh
                // is then called, no attached event is raised for COM7.
                this.lstPorts = ReadPorts();
                return this.lstPorts;
            }
        }

        public void RegisterForDeviceChange(bool bRegister)
        {
            this.bRegistered = bRegister;
        }

        public void ProcessWindowsMessage(Message m, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
        {
            // Other device-change codes fall through and leave handled as it was.
            if (!this.bRegistered || msg != WM_DEVICECHANGE) return;
            int iEvent = wParam.ToInt32();
            if (iEvent == DBT_DEVICEARRIVAL || iEvent == DBT_DEVICEREMOVECOMPLETE)
            {
                Refresh();
                handled = true;
            }
        }

        /// <summary>Compares the present ports with the last list and raises the events for the difference.</summary>
        public void Refresh()
        {
            List<UsbSerialPort> lstOld = this.lstPorts;
            List<UsbSerialPort> lstNew = ReadPorts();
            // The stored list is replaced before the events fire, so a handler that calls Refresh
            // again sees no repeat of the same change.
            this.lstPorts = lstNew;
            List<USBDeviceEventArgs> lstAdded = lstNew.Where(n => !lstOld.Any(o => o.PortName == n.PortName)).Select(ToArgs).ToList();
            List<USBDeviceEventArgs> lstRemoved = lstOld.Where(o => !lstNew.Any(n => n.PortName == o.PortName)).Select(ToArgs).ToList();
            // Attached is raised before Removed. Names are matched with case-sensitive equality.
            if (lstAdded.Count > 0) USBDeviceAttached?.Invoke(this, lstAdded);
            if (lstRemoved.Count > 0) USBDeviceRemoved?.Invoke(this, lstRemoved);
        }

        private static USBDeviceEventArgs ToArgs(UsbSerialPort oPort)
        {
            // Only the three listed subtypes map to their own product type. Every other subtype,
            // including UNKNOWN from ReadPorts, becomes SERIALPORT.
            return new USBDeviceEventArgs(new DeviceIdentifier
            {
                PortName = oPort.PortName,
                Product = oPort.Product,
                ProductType = oPort.Product == ESubType.BABYLIN ? EProductType.BABYLIN_LIN
                    : oPort.Product == ESubType.CHANTAL ? EProductType.CHANTAL
                    : oPort.Product == ESubType.USNIFF ? EProductType.USNIFF
                    : EProductType.SERIALPORT,
                SerialNumber = oPort.SerialNumber,
                SerialNumberBytes = System.Text.Encoding.ASCII.GetBytes(oPort.SerialNumber),
            }, oPort);
        }

        private static List<UsbSerialPort> ReadPorts()
        {
            string[] saNames;
            // A failing lookup yields an empty list, and the next Refresh then reports every
            // stored port as removed.
            try { saNames = SerialPort.GetPortNames(); }
            catch (Exception) { saNames = new string[0]; }
            // Distinct drops a name that is listed twice, and sorting keeps the order stable
            // between reads.
            return saNames.Distinct().OrderBy(s => s).Select(s => new UsbSerialPort(s, ESubType.UNKNOWN)).ToList();
        }

        public void Dispose()
        {
            // Only stops message handling. Subscribers stay attached, and Refresh still works when
            // it is called directly.
            this.bRegistered = false;
        }
    }
}
