using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace GarroVik.Communication.USB
{
    /// <summary>
    /// A serial port that sits on a USB device (USB-to-serial converter, BabyLIN, Chantal, USniff).
    /// Sorted and compared by its port name.
    /// </summary>
    public class UsbSerialPort : IPort
    {
        public UsbSerialPort(string portName, ESubType product, string serialNumber = "", string vid = "", string pid = "")
        {
            this.PortName = portName ?? string.Empty;
            this.Product = product;
            this.SerialNumber = serialNumber ?? string.Empty;
            this.VID = vid ?? string.Empty;
            this.PID = pid ?? string.Empty;
        }

        public string PortName { get; }
        public EPortType PortType => EPortType.USB;
        public object Tag { get; set; }
        public ESubType Product { get; set; }
        public string SerialNumber { get; set; }
        public string VID { get; set; }
        public string PID { get; set; }

        /// <summary>
        /// Reads serial number, VID and PID from a device instance path such as
        /// "USB\VID_10C4&amp;PID_EA60\0001" (the names the port list carries for each COM port).
        /// </summary>
        public static bool GetSerialNumberFromRegistryName(string sRegistryName, out string sSerialNumber, out string sVID, out string sPID)
        {
            sSerialNumber = sVID = sPID = string.Empty;
            if (string.IsNullOrEmpty(sRegistryName)) return false;
            Match m = Regex.Match(sRegistryName, @"VID_([0-9A-Fa-f]{4})&PID_([0-9A-Fa-f]{4})(?:[^\\]*)\\([^\\]+)");
            if (!m.Success) return false;
            sVID = m.Groups[1].Value.ToUpperInvariant();
            sPID = m.Groups[2].Value.ToUpperInvariant();
            sSerialNumber = m.Groups[3].Value;
            return true;
        }

        public int CompareTo(string other) => string.Compare(this.PortName, other, StringComparison.OrdinalIgnoreCase);
        public int Compare(string x, string y) => string.Compare(x, y, StringComparison.OrdinalIgnoreCase);
        public int CompareTo(object obj) => CompareTo(obj is IPort p ? p.PortName : obj?.ToString());
        public override string ToString() => this.PortName;
    }
}
