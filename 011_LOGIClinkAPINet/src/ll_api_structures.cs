/*
 * Declares the sequentially laid out records exchanged with the device: button clicks, NFC UIDs
 * and states, errors, firmware file info, interface and table statistics, and user profiles,
 * states and event records. Fixed buffers keep byte and uint arrays inline. The net_ types restate
 * the BLE address, whitelist and scan parameters with managed arrays in place of fixed buffers and
 * pointers. Records nest by value: ll_user_event_record_t embeds ll_user_state_t, which embeds
 * ll_uid_t and user_position_t.
 */
using System;
using System.Runtime.InteropServices;

#region Structures LinAPI

namespace LOGIClinkAPINet
{
    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ll_buttons_t
    {
        public byte clicks_up;
        public byte clicks_down;
        public byte clicks_reset;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ll_nfc_uid_t
    {
        public byte length;

        /// <summary>
        /// Ten bytes reserved inline after the length byte, giving the struct 11 bytes in total.
        /// </summary>
        public fixed byte uid[10];
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct nfcStruct
    {
        public ll_nfc_uid_t uid;
        public ll_nfc_state_t state;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ll_error_t
    {
        public byte error;
        /// <summary>
        /// With default packing, the uint is aligned to four bytes, so three padding bytes follow
        /// error when the struct is marshaled.
        /// </summary>
        public uint rawError;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ll_fw_file_info_t
    {
        public ll_device_t deviceToFlash;
        public byte app_ver_major;
        public byte app_ver_minor;
        public ushort app_patch_level;
        public byte minHwRev;
        public byte maxHwRev;
        public uint internalVersion;
        public byte localChanges;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ll_interfaceRunningStatistics_t
    {
        public uint totalConnectionTime;
        /// <summary>
        /// Embeds the 32-byte ll_uid_t inline, between two uint fields.
        /// </summary>
        public ll_uid_t lastUID;
        public uint numberOfLogins;
        public uint internalRXBytes;
        public uint internalTXBytes;
        public uint externalRXBytes;
        public uint externalTXBytes;
        public uint internalRXPeak;
        public uint internalTXPeak;
        public uint externalRXPeak;
        public uint externalTXPeak;
        public ll_intf intf;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ll_scan_result
    {
        public byte[] ID;
        public ll_intf intf;
    }

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ll_tableRunningStatistics_t
    {
        public Int64 startTime;
        public uint timespan;
        public uint sitStandCycles;
        /// <summary>
        /// Three uint slots stored inline, twelve bytes in all.
        /// </summary>
        public fixed uint timeAtPosition[3];
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ll_uid_t
    {
        /// <summary>
        /// Thirty-two bytes inline, larger than the ten-byte UID buffer of ll_nfc_uid_t.
        /// </summary>
        public fixed byte id[32];
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ll_user_event_record_t
    {
        /// <summary>
        /// Embeds a whole ll_user_state_t, which itself contains the 32-byte uid.
        /// </summary>
        public ll_user_state_t event_record;
        public byte login;
        public byte overflow;
        public uint age;
        public uint timestamp;
        public uint index;
        public Int64 absoluteTime;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ll_user_profile_t
    {
        public ll_uid_t uid;

        public ushort preferredSittingHeight;
        public ushort preferredStandingHeight;
        public ushort hysteresisSittingHeight;
        public ushort hysteresisStandingHeight;
        public uint awayTimeOut;
        public uint inactiveTimeOut;
        public uint occupationTimeOut;
        public ll_systemParameterButtonsSettingsFlag_t buttonsSettingsMask;
        public ll_systemParameterButtonsSettingsFlag_t buttonsSettings;

        /// <summary>
        /// ByValArray with SizeConst 2 makes the marshaler lay out two ll_nfc_uid_t entries inline.
        /// Each entry is 11 bytes, one length byte plus ten UID bytes, so the pair takes 22 bytes.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
        public ll_nfc_uid_t[] NFC;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ll_user_state_t
    {
        public ll_uid_t uid;
        /// <summary>
        /// Two one-byte enums, so the position adds two bytes after the 32-byte uid.
        /// </summary>
        public user_position_t position;
        public ll_intf openIntf;
    };
    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct user_position_t
    {
        public ll_table_position_t tablePosition;
        public ll_user_activity_t userActivity;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct net_ble_addr
    {
        public byte addrType;
        /// <summary>
        /// Managed array in place of the fixed six-byte buffer of ble_addr_t.
        /// </summary>
        public byte[] addr;
    };
    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct net_ble_whitelist
    {
        public byte addr_count;
        /// <summary>
        /// Managed array of addresses in place of the pointer-to-pointer of ble_gap_whitelist_t;
        /// addr_count is kept as its own field.
        /// </summary>
        public net_ble_addr[] addrs;
    };
    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct net_ble_scan_params
    {
        public byte active;
        public byte selective;
        /// <summary>
        /// Embedded by value, in the same field order as ble_gap_scan_params_t.
        /// </summary>
        public net_ble_whitelist whitelist;
        public ushort interval;
        public ushort window;
        public ushort timeout;
    };
}

#endregion Structures LinAPI
