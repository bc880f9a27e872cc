/*
 * Enums classify ports, products and product subtypes, the subtype values numbered in blocks of
 * hundreds. IPort describes a port by type, name and a free Tag and can be compared with strings;
 * IProcessWindowsMessage lets an object handle a forwarded Windows message and report it as
 * handled.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Microsoft.Win32.SafeHandles;
using System.IO.Ports;
using System.Runtime.InteropServices.ComTypes;
using System.Diagnostics.Eventing.Reader;
using System.Diagnostics.SymbolStore;

namespace GarroVik.Tools2.Utilities.USBClassLibrary
{
    public enum EPortType{ UNKNOWN=0, USB=1, SERIAL=2 };
    public enum EProductType { UNKNOWN = 0, SERIALPORT, USB_SERIALPORT, LOGICLINK_LIN_TUNNEL,LOGICLINK_USB,BABYLIN_LIN,USNIFF,CHANTAL };
    public enum ESubType { UNKNOWN = 0,CP210X=101,FTDI_D2XX=102, LOGICLINK_USB=201, LOGICLINK_HID=202, BABYLIN=301, USNIFF=401,CHANTAL=402 };


    public interface IPort:IComparable<string>, IComparer<string>, IComparable
    {
        EPortType PortType { get; }
        string PortName { get; }
        object Tag { get; set; }
    }



    public interface IProcessWindowsMessage
    {
        void ProcessWindowsMessage(Message m, int Msg, IntPtr WParam, IntPtr LParam, ref bool handled);
    }
}
