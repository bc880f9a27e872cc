/*
 * Declares a PIR callback record, holding an edge, a time and a managed data array, and an address
 * with an inline eight-byte buffer.
 */
using System.Runtime.InteropServices;

namespace LOGIClinkAPINet
{
    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct pirCbData
    {
        public byte edge;
        public uint time;
        public byte[] data;
        public byte len;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct wifi_addr_t
    {
        public byte type;
        public fixed byte addr[8];
    };
}
