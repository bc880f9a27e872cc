/*
 * Declares the connected BLE device record, the wake-up pin modes and a pair of firmware-update
 * progress counters.
 */
using System.Runtime.InteropServices;

namespace LOGIClinkAPINet
{
    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ll_ble_device_t
    {
        public ble_addr_t addr;
        public ble_gap_conn_params_t connParams;
        public ushort connHndl;
        /// <summary>
        /// No access modifier, so services is private and can't be set from outside the struct.
        /// </summary>
        ble_srv_t[] services;
        public byte numOfServ;
    };

    public enum wakeupPin_mode_t : byte
    {
        wakeupPin_mode_low = 0x00,
        wakeupPin_mode_high = 0x01,
        wakeupPin_mode_none_unbind = 0x02,
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct fwUpdateProgress
    {
        public ushort progress;
        public ushort total;
    };
}
