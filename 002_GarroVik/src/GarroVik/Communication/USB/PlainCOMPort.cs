/*
 * Wraps a bare serial port name as an IPort of type SERIAL, so it can be listed and sorted next to
 * USB ports. A null name becomes an empty string.
 */
using System;

namespace GarroVik.Communication.USB
{
    /// <summary>A serial port known only by its name (not found among the USB devices).</summary>
    public class PlainCOMPort : IPort
    {
        public PlainCOMPort(string sPortName)
        {
            this.PortName = sPortName ?? string.Empty;
        }

        public string PortName { get; }
        public EPortType PortType => EPortType.SERIAL;
        public object Tag { get; set; }

        public int CompareTo(string other) => string.Compare(this.PortName, other, StringComparison.OrdinalIgnoreCase);
        public int Compare(string x, string y) => string.Compare(x, y, StringComparison.OrdinalIgnoreCase);
        /// <summary>
        /// Another IPort compares by its name, ignoring case, so "com3" and "COM3" compare equal.
        /// </summary>
        public int CompareTo(object obj) => CompareTo(obj is IPort p ? p.PortName : obj?.ToString());
        public override string ToString() => this.PortName;
    }
}
