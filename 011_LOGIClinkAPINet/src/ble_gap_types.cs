/*
 * Declares the sequentially laid out BLE GAP records and codes: device addresses, whitelists,
 * connection and scan parameters, discovery results, received-data records, and event, DTM and
 * timeout enums. The scan parameters embed a whitelist by value, and the whitelist reaches its
 * addresses through a pointer to pointers. Address bytes sit inline in fixed buffers, while
 * bleDevFound carries a managed-array address and data instead.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.AccessControl;

namespace LOGIClinkAPINet
{
    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ble_addr_t
    {
        public byte addrType;
        /// <summary>
        /// Inline six-byte buffer, so the address takes six bytes inside the struct itself rather
        /// than holding a reference; this matches a 48-bit Bluetooth device address.
        /// </summary>
        public fixed byte addr[6];
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ble_gap_whitelist_t
    {
        public byte addr_count;
        /// <summary>
        /// Pointer to an array of pointers, each pointing to one ble_addr_t, so the addresses
        /// themselves live outside this struct; addr_count sits before it.
        /// </summary>
        public ble_addr_t** pp_adrs;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ble_gap_conn_params_t
    {
        public ushort min_conn_interval;
        public ushort max_conn_interval;
        public ushort slave_latency;
        public ushort conn_sup_timeout;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct bleDevFound
    {
        /// <summary>
        /// Uses net_ble_addr, whose address is a managed byte array, not the fixed buffer of
        /// ble_addr_t.
        /// </summary>
        public net_ble_addr addr;
        public byte[] data;
        public byte dataLen;
    }

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ble_gap_scan_params_t
    {
        public byte active;
        public byte selective;
        public ble_gap_whitelist_t whitelist;
        public ushort interval;
        public ushort window;
        public ushort timeout;
    };

    /// <summary>
    /// The values start at 1, so a zero value matches no named event.
    /// </summary>
    public enum ble_evt_t : UInt16
    {
        ll_ble_gap_evt_connected = 1,
        ll_ble_gap_evt_disconnected = 2,
        ll_ble_evt_discovery_completed = 3,
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct bleGadgetStatus
    {
        /// <summary>
        /// Embeds ll_ble_device_t by value, including that struct's managed services array.
        /// </summary>
        public ll_ble_device_t device;
        public ble_evt_t evt;
    };

    public enum handsetProtocol_t : byte
    {
        handsetProtocol_None = 0x00,
        handsetProtocol_DORTERIO = 0x01,                          /*LOGIC Link device Protocol*/
        handsetProtocol_XCP = 0x02,                          /*XModem Control Protocol    */
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct dispatchedDataRcv
    {
        public ll_intf source;
        /// <summary>
        /// Both data and length are single bytes here, so the struct itself holds only one data
        /// byte.
        /// </summary>
        public byte data;
        public byte length;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct bleDataRcv
    {
        public ushort connHndl;
        public ushort charHndl;
        public byte len;
        /// <summary>
        /// As in dispatchedDataRcv, data is one byte placed after len.
        /// </summary>
        public byte data;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct bleRegDataRcv
    {
        public ushort connHndl;
        public ushort charHndl;
        /// <summary>
        /// port sits between charHndl and len; sequential layout makes this field order fix every
        /// following offset.
        /// </summary>
        public byte port;
        public byte len;
        public byte data;
    };

    public enum dtm_cmd_t : byte
    {
        kDtmCmdReset     = 0, ///< Reset radio operation.
        kDtmCmdReceiver  = 1, ///< Run receiver test.
        kDtmCmdTransmitter = 2, ///< Run transmitter test.
        kDtmCmdTestEnd = 3, ///< Stop current operation.
    };
    public enum dtm_pkt_t : byte
    {
        kDtmPktPrbs9   = 0x00, ///< PRBS 9 packet pattern (Only used for radio verification).
        kDtmPkt0x0f   = 0x01, ///< LSB 00001111 packet pattern.
        kDtmPkt0x55   = 0x02, ///< LSB 01010101 packet pattern.
        kDtmPktVendSpec= 0xFF, ///< Vendor specific packet pattern. Not supported by this Bluetooth stack.
    };

    public enum ll_ble_gap_timeout_t : byte
    {
        ll_ble_gap_timeout_adv = 0x00,            /**< Advertising. */
        ll_ble_gap_timeout_sec_req = 0x01,        /**< Security request. */
        ll_ble_gap_timeout_scan = 0x02,           /**< Scanning. */
        ll_ble_gap_timeout_conn = 0x03,           /**< Connection. */
    };

}
