// Stand-in for the LOGIClink dongle driver: the managed class LOGIClinkAPINet.LOGIClink over the
// native LOGIClink API library, which cannot be had here. It simulates one dongle on USB: Scan
// reports it, Connect takes its address, fields read back what was written per access level, and
// LIN traffic (direct mode, packets, wake-up pulses) goes over the simulated LIN bus in the
// BabyLIN stand-in library (libBabyLIN.so, stubs/BabyLIN), where a simulated slave can answer;
// in LIN slave mode the dongle listens to the bus, answers the headers of the IDs given a
// response and reports the frames of the IDs it was asked to receive. Firmware updates write the
// image of a firmware file (layout in the firmware region) into the device it names, which then reports
// the file's version.
// Only the members the communication library (002) calls. Compiled into LOGIClinkAPINet.dll.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;

namespace LOGIClinkAPINet
{
    /// <summary>
    /// Holds the whole simulated dongle in this object's fields, so parameter fields, firmware
    /// versions, LED state and height start afresh with each new instance and nothing reaches
    /// hardware. Connect succeeds only with the USB interface flag and the exact address Scan
    /// reports, and many calls answer not_connected until then; Disconnect and ResetDevice first
    /// leave direct mode and stop the slave listener. In LIN slave mode a background thread reads
    /// the bus in 10 ms waits, sharing the response and receive tables with the caller's thread
    /// under a lock on linSlaveResponses.
    /// </summary>
    public class LOGIClink : IDisposable
    {
        /// <summary>Address of the simulated dongle, as Scan reports it.</summary>
        public static readonly byte[] DongleAddress = { 0x00, 0x4C, 0x4C, 0x00, 0x00, 0x01 };

        private const int C_BUS_LISTENER = 1;
        private const byte C_SYNC = 0x55;

        [DllImport("BabyLIN")] private static extern void SimLinBus_attach(int listener, int on);
        [DllImport("BabyLIN")] private static extern void SimLinBus_break();
        [DllImport("BabyLIN")] private static extern void SimLinBus_write(byte[] data, int len);
        [DllImport("BabyLIN")] private static extern int SimLinBus_read(int listener, byte[] buf, int size, int timeoutMs);

        private readonly Dictionary<(ll_parameter_access_level_t, uint), byte[]> fields = new Dictionary<(ll_parameter_access_level_t, uint), byte[]>();
        private readonly Dictionary<byte, byte[]> linSlaveResponses = new Dictionary<byte, byte[]>();
        private readonly HashSet<byte> linSlaveReceived = new HashSet<byte>();
        private Thread linSlave;
        private volatile bool linSlaveListening;
        private readonly HashSet<string> hookedCallbacks = new HashSet<string>();
        private bool connected;
        private DateTime connectedSince;
        private bool directMode;
        private ll_lin_mode linMode = ll_lin_mode.LIN_SLAVE_MODE;
        private uint linBaudRate = 19200;
        private byte directReadReportSize = 8;
        private bool ledBound;
        private ll_led_t ledsOn;
        private ushort height = 700;

        public event EventHandler<ll_scan_result> ScanCBEvent;
        public event EventHandler<LINJumboComplete> LINJumboCompleteCBEvent;
        public event EventHandler<LINResponse> LINResponseCBEvent;
        public event EventHandler<byte> LINCrcMissmatchCBEvent;
        public event EventHandler<LINWakeUp> LINWakeUpCompleteCBEvent;
        public event EventHandler<fwUpdateProgress> FwUpdateProgressCbEvent;
        public event EventHandler<ushort> HeightCBEvent;
        public event EventHandler<ll_error_t> DisplayedErrorCBEvent;

        public LOGIClink(string dllFolder = null)
        {
        }

        public void Dispose()
        {
            Disconnect();
        }

        #region callbacks: each event fires only once its native callback is hooked up
        public void setOnScanCallback() { hookedCallbacks.Add(nameof(ScanCBEvent)); }
        public void setOnFwUpdateProgressCallback() { hookedCallbacks.Add(nameof(FwUpdateProgressCbEvent)); }
        public void setOnLINResponseCallback() { hookedCallbacks.Add(nameof(LINResponseCBEvent)); }
        public void setOnLINWakeUpCallback() { hookedCallbacks.Add(nameof(LINWakeUpCompleteCBEvent)); }
        public void setOnLINJumboCompleteCallback() { hookedCallbacks.Add(nameof(LINJumboCompleteCBEvent)); }
        public void setOnLINCrcMissmatchCallback() { hookedCallbacks.Add(nameof(LINCrcMissmatchCBEvent)); }
        public void setOnHeightCallback() { hookedCallbacks.Add(nameof(HeightCBEvent)); }
        public void setOnDisplayedErrorCallback() { hookedCallbacks.Add(nameof(DisplayedErrorCBEvent)); }

        private void Raise<T>(EventHandler<T> handler, string name, T args)
        {
            if (hookedCallbacks.Contains(name))
            {
                handler?.Invoke(this, args);
            }
        }
        #endregion

        #region connection
        public ll_status_t Scan()
        {
            // SIM_NO_LIN_ADAPTERS set: no dongle plugged in (and no BabyLIN), the scan finds nothing.
            if (Environment.GetEnvironmentVariable("SIM_NO_LIN_ADAPTERS") != null) return ll_status_t.ll_status_success;
            Raise(ScanCBEvent, nameof(ScanCBEvent), new ll_scan_result { ID = (byte[])DongleAddress.Clone(), intf = ll_intf.ll_intf_flag_usb });
            return ll_status_t.ll_status_success;
        }

        public ll_status_t Connect(ll_intf ll_Interface, byte[] aAddress)
        {
            if (aAddress == null || aAddress.Length == 0)
            {
                return ll_status_t.ll_status_invalid_parameter;
            }
            if ((ll_Interface & ll_intf.ll_intf_flag_usb) == 0 || !aAddress.SequenceEqual(DongleAddress))
            {
                return ll_status_t.ComNotOperational;
            }
            if (connected)
            {
                return ll_status_t.ll_status_already_connected;
            }
            connected = true;
            connectedSince = DateTime.Now;
            return ll_status_t.ll_status_success;
        }

        public ll_status_t Connect_Encrypted(ll_intf ll_Interface, byte[] aAddress, byte[] oConnectEncr)
        {
            return oConnectEncr == null ? ll_status_t.ll_status_invalid_parameter : Connect(ll_Interface, aAddress);
        }

        public ll_status_t Disconnect()
        {
            if (!connected)
            {
                return ll_status_t.ll_status_not_connected;
            }
            LINExitDirectMode();
            StopSlave();
            connected = false;
            return ll_status_t.ll_status_success;
        }

        public ll_status_t ResetDevice(ll_intf ll_Interface)
        {
            if (!connected)
            {
                return ll_status_t.ll_status_not_connected;
            }
            LINExitDirectMode();
            StopSlave();
            lock (linSlaveResponses)
            {
                linSlaveResponses.Clear();
                linSlaveReceived.Clear();
            }
            linMode = ll_lin_mode.LIN_SLAVE_MODE;
            return ll_status_t.ll_status_success;
        }

        public ll_status_t RegisterEvent(ll_event_t ll_Event, byte bSubscribe)
        {
            return connected ? ll_status_t.ll_status_success : ll_status_t.ll_status_not_connected;
        }
        #endregion

        #region versions and identity
        public ll_status_t GetApiVersion(ref uint version)
        {
            version = 0x00010000;
            return ll_status_t.ll_status_success;
        }

        /// <summary>The version of the firmware the device holds (ll_device_all: the core's, as product and library version).</summary>
        public ll_status_t GetFwVersion(ll_device_t enDevice, out uint iMajor, out uint iMinor, out uint iPatch, out uint iInternalVersion, out byte localChanges)
        {
            ll_fw_file_info_t fw = firmware[enDevice == ll_device_t.ll_device_all ? ll_device_t.ll_core : enDevice].Info;
            iMajor = fw.app_ver_major; iMinor = fw.app_ver_minor; iPatch = fw.app_patch_level; iInternalVersion = fw.internalVersion; localChanges = fw.localChanges;
            return connected ? ll_status_t.ll_status_success : ll_status_t.ll_status_not_connected;
        }

        public ll_status_t GetLLSerialNumber(out ulong uSerial, out ushort uHwRev, out ll_version_t enVersion)
        {
            uSerial = BitConverter.ToUInt32(DongleAddress, 2);
            uHwRev = C_HW_REV;
            enVersion = ll_version_t.STANDARD;
            return connected ? ll_status_t.ll_status_success : ll_status_t.ll_status_not_connected;
        }

        public ll_status_t GetUptime(ref uint uUptime)
        {
            uUptime = connected ? (uint)(DateTime.Now - connectedSince).TotalSeconds : 0;
            return connected ? ll_status_t.ll_status_success : ll_status_t.ll_status_not_connected;
        }

        public string GetErrorDescription(ll_status_t statuscode)
        {
            return string.Format("{0} ({1})", statuscode, (int)statuscode);
        }

        public ll_status_t GetProductionSerial(out byte[] productionSerialData)
        {
            return GetField((uint)ll_parameterID_t.ll_par_production_serial, ll_parameter_access_level_t.ll_parameter_access_nvm_production, out productionSerialData);
        }
        #endregion

        #region parameter fields, kept per access level
        public ll_status_t GetField(uint uParameterID, ll_parameter_access_level_t ll_Access, out byte[] aReadData)
        {
            aReadData = new byte[0];
            if (!connected)
            {
                return ll_status_t.ll_status_not_connected;
            }
            if (!fields.TryGetValue((ll_Access, uParameterID), out byte[] data))
            {
                return ll_status_t.ll_status_parameter_uninitialized;
            }
            aReadData = (byte[])data.Clone();
            return ll_status_t.ll_status_success;
        }

        public ll_status_t GetFieldEx(bool bConfirm, uint uParameterID, ll_parameter_access_level_t ll_Access, out byte[] aReadData)
        {
            return GetField(uParameterID, ll_Access, out aReadData);
        }

        public ll_status_t SetField(uint uParameterID, ll_parameter_access_level_t ll_Access, byte[] aWriteData)
        {
            if (!connected)
            {
                return ll_status_t.ll_status_not_connected;
            }
            if (aWriteData == null)
            {
                return ll_status_t.ll_status_invalid_parameter;
            }
            fields[(ll_Access, uParameterID)] = (byte[])aWriteData.Clone();
            return ll_status_t.ll_status_success;
        }

        public ll_status_t SetFieldEx(bool bConfirm, uint uParameterID, ll_parameter_access_level_t ll_Access, byte[] aWriteData)
        {
            return SetField(uParameterID, ll_Access, aWriteData);
        }

        public ll_status_t InvalidateParameterContainingField(uint uParameterID, ll_parameter_access_level_t ll_Access)
        {
            if (!connected)
            {
                return ll_status_t.ll_status_not_connected;
            }
            fields.Remove((ll_Access, uParameterID));
            return ll_status_t.ll_status_success;
        }

        public ll_status_t InvalidateParameterContainingFieldEx(bool bConfirm, uint uParameterID, ll_parameter_access_level_t ll_Access)
        {
            return InvalidateParameterContainingField(uParameterID, ll_Access);
        }

        public ll_status_t InvalidateParametersOnLayer(bool bConfirm, ll_parameter_access_level_t ll_Access)
        {
            if (!connected)
            {
                return ll_status_t.ll_status_not_connected;
            }
            foreach (var key in fields.Keys.Where(k => k.Item1 == ll_Access).ToList())
            {
                fields.Remove(key);
            }
            return ll_status_t.ll_status_success;
        }

        /// <summary>The fields live in the simulated dongle already, so storing and loading keep them as they are.</summary>
        public ll_status_t StoreParametersToLLEx(bool bConfirm, ll_parameter_access_level_t ll_Access)
        {
            return connected ? ll_status_t.ll_status_success : ll_status_t.ll_status_not_connected;
        }

        public ll_status_t LoadParametersFromLLEx(bool bConfirm)
        {
            return connected ? ll_status_t.ll_status_success : ll_status_t.ll_status_not_connected;
        }

        public ll_status_t GetParametersStructureJSON(out string sJSON)
        {
            sJSON = "{\"fields\":[" + string.Join(",", fields.Keys.OrderBy(k => k.Item1).ThenBy(k => k.Item2)
                .Select(k => string.Format("{{\"id\":{0},\"level\":{1},\"size\":{2}}}", k.Item2, (int)k.Item1, fields[k].Length))) + "]}";
            return connected ? ll_status_t.ll_status_success : ll_status_t.ll_status_not_connected;
        }
        #endregion

        #region firmware
        // A firmware file of the dongle: the fields of ll_fw_file_info_t packed, little-endian (the device
        // to flash first, then application version major, minor, patch level (2 bytes), lowest and highest
        // hardware revision, internal version (4 bytes), local changes: 12 bytes), the image, and the
        // CRC-32 of all bytes before it (4 bytes).
        private const int C_FW_HEADER_SIZE = 12;
        private const int C_FW_BLOCK_SIZE = 256;
        private const byte C_HW_REV = 1;

        /// <summary>What a device of the dongle holds: its firmware image and the file header it came with.</summary>
        private class Firmware
        {
            public ll_fw_file_info_t Info;
            public byte[] Memory = new byte[0];
            public uint Crc;
        }

        // each device as delivered: firmware 1.2.0 (product 1, library 2 for ll_device_all)
        private readonly Dictionary<ll_device_t, Firmware> firmware = new[] { ll_device_t.ll_core, ll_device_t.ll_ble_fw, ll_device_t.ll_ble_fwsd, ll_device_t.ll_wifi }
            .ToDictionary(d => d, d => new Firmware { Info = new ll_fw_file_info_t { deviceToFlash = d, app_ver_major = 1, app_ver_minor = 2, minHwRev = C_HW_REV, maxHwRev = C_HW_REV } });

        private static ll_status_t ReadFwFile(string sFilePath, out ll_fw_file_info_t fileInfo, out byte[] image)
        {
            fileInfo = new ll_fw_file_info_t();
            image = new byte[0];
            if (!File.Exists(sFilePath))
            {
                return ll_status_t.ll_status_file_problem;
            }
            byte[] file = File.ReadAllBytes(sFilePath);
            if (file.Length < C_FW_HEADER_SIZE + 4 || Crc32(file, file.Length - 4) != BitConverter.ToUInt32(file, file.Length - 4)
                || !Enum.IsDefined(typeof(ll_device_t), file[0]) || file[0] == (byte)ll_device_t.ll_device_all)
            {
                return ll_status_t.ll_status_file_problem;
            }
            fileInfo = new ll_fw_file_info_t
            {
                deviceToFlash = (ll_device_t)file[0],
                app_ver_major = file[1],
                app_ver_minor = file[2],
                app_patch_level = BitConverter.ToUInt16(file, 3),
                minHwRev = file[5],
                maxHwRev = file[6],
                internalVersion = BitConverter.ToUInt32(file, 7),
                localChanges = file[11]
            };
            image = file.Skip(C_FW_HEADER_SIZE).Take(file.Length - C_FW_HEADER_SIZE - 4).ToArray();
            return ll_status_t.ll_status_success;
        }

        public ll_status_t GetFwFileInfo(string sFlashFilePath, out ll_fw_file_info_t fileInfo)
        {
            return ReadFwFile(sFlashFilePath, out fileInfo, out byte[] _);
        }

        /// <summary>
        /// The device the file names erases its firmware memory, takes the image block by block (progress
        /// after each block), then checks the CRC-32 of header and memory against the file's and runs the
        /// new firmware, whose version it reports from then on.
        /// </summary>
        public ll_status_t UpdateFirmware(string sFilePath)
        {
            if (!connected)
            {
                return ll_status_t.ll_status_not_connected;
            }
            ll_status_t status = ReadFwFile(sFilePath, out ll_fw_file_info_t fileInfo, out byte[] image);
            if (status != ll_status_t.ll_status_success)
            {
                return status;
            }
            if (C_HW_REV < fileInfo.minHwRev || C_HW_REV > fileInfo.maxHwRev)
            {
                return ll_status_t.ll_status_ll_incompatible_fw_hw;
            }
            byte[] file = File.ReadAllBytes(sFilePath);
            var fw = new Firmware { Info = fileInfo, Memory = Enumerable.Repeat((byte)0xFF, image.Length).ToArray(), Crc = BitConverter.ToUInt32(file, file.Length - 4) };
            firmware[fileInfo.deviceToFlash].Memory = fw.Memory;
            ushort total = (ushort)Math.Max(1, (image.Length + C_FW_BLOCK_SIZE - 1) / C_FW_BLOCK_SIZE);
            for (int block = 0; block < total; block++)
            {
                int offset = block * C_FW_BLOCK_SIZE;
                Array.Copy(image, offset, fw.Memory, offset, Math.Min(C_FW_BLOCK_SIZE, image.Length - offset));
                Raise(FwUpdateProgressCbEvent, nameof(FwUpdateProgressCbEvent), new fwUpdateProgress { progress = (ushort)(block + 1), total = total });
            }
            byte[] written = file.Take(C_FW_HEADER_SIZE).Concat(fw.Memory).ToArray();
            if (Crc32(written, written.Length) != fw.Crc)
            {
                return ll_status_t.ll_status_file_problem;
            }
            firmware[fileInfo.deviceToFlash] = fw;
            return ll_status_t.ll_status_success;
        }

        /// <summary>CRC-32 (IEEE 802.3, reflected, polynomial 0xEDB88320) of the first count bytes.</summary>
        private static uint Crc32(byte[] data, int count)
        {
            uint crc = 0xFFFFFFFF;
            for (int i = 0; i < count; i++)
            {
                crc ^= data[i];
                for (int bit = 0; bit < 8; bit++)
                {
                    crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xEDB88320 : crc >> 1;
                }
            }
            return ~crc;
        }
        #endregion

        #region LEDs and desk handset
        public ll_status_t LedBindToMe(bool bBind)
        {
            ledBound = bBind && connected;
            return connected ? ll_status_t.ll_status_success : ll_status_t.ll_status_not_connected;
        }

        public ll_status_t LedOn(ll_led_t led, byte intensity)
        {
            if (!ledBound)
            {
                return ll_status_t.ll_status_ll_operation_not_allowed;
            }
            ledsOn |= led;
            return ll_status_t.ll_status_success;
        }

        public ll_status_t LedOff(ll_led_t led, byte intensity)
        {
            if (!ledBound)
            {
                return ll_status_t.ll_status_ll_operation_not_allowed;
            }
            ledsOn &= ~led;
            return ll_status_t.ll_status_success;
        }

        public ll_status_t DriveUp() { return DriveToPos((ushort)Math.Min(ushort.MaxValue, height + 10)); }
        public ll_status_t DriveDown() { return DriveToPos((ushort)Math.Max(0, height - 10)); }

        public ll_status_t DriveToPos(ushort uHeight)
        {
            if (!connected)
            {
                return ll_status_t.ll_status_not_connected;
            }
            height = uHeight;
            Raise(HeightCBEvent, nameof(HeightCBEvent), height);
            return ll_status_t.ll_status_success;
        }

        public ll_status_t GetHeight(out ushort sHeight, out uint sTime)
        {
            sHeight = height;
            sTime = connected ? (uint)(DateTime.Now - connectedSince).TotalMilliseconds : 0;
            return connected ? ll_status_t.ll_status_success : ll_status_t.ll_status_not_connected;
        }

        public ll_status_t SendS0()
        {
            return connected ? ll_status_t.ll_status_success : ll_status_t.ll_status_not_connected;
        }
        #endregion

        #region LIN over the simulated bus
        public ll_status_t LINSetDirectReadReportSize(byte size)
        {
            directReadReportSize = size;
            return ll_status_t.ll_status_success;
        }

        public ll_status_t LINSwitchMode(ll_lin_mode ll_mode, uint uBaudRate)
        {
            if (!connected)
            {
                return ll_status_t.ll_status_not_connected;
            }
            if (ll_mode != ll_lin_mode.LIN_SLAVE_MODE)
            {
                StopSlave();
            }
            linMode = ll_mode;
            linBaudRate = uBaudRate;
            return ll_status_t.ll_status_success;
        }

        public ll_status_t LINEnterDirectMode(uint uBaudRate, uart_parity ll_Parity)
        {
            if (!connected)
            {
                return ll_status_t.ll_status_not_connected;
            }
            StopSlave();
            linBaudRate = uBaudRate;
            directMode = true;
            SimLinBus_attach(C_BUS_LISTENER, 1);
            return ll_status_t.ll_status_success;
        }

        public ll_status_t LINExitDirectMode()
        {
            if (directMode)
            {
                SimLinBus_attach(C_BUS_LISTENER, 0);
            }
            directMode = false;
            return ll_status_t.ll_status_success;
        }

        public ll_status_t LINWriteDirect(byte[] aSendBuffer)
        {
            if (!directMode)
            {
                return ll_status_t.ll_status_ll_operation_not_allowed;
            }
            if (aSendBuffer == null)
            {
                return ll_status_t.ll_status_invalid_parameter;
            }
            SimLinBus_write(aSendBuffer, aSendBuffer.Length);
            // the dongle's own bytes come back over the single-wire bus; it drops them, so a direct
            // read hands back only what others sent (002's tunnel reads the answer alone)
            SimLinBus_read(C_BUS_LISTENER, new byte[aSendBuffer.Length], aSendBuffer.Length, 0);
            return ll_status_t.ll_status_success;
        }

        /// <summary>Reads iCount bytes others sent on the bus; fewer within uTimeout ms is a timeout and the buffer holds what came.</summary>
        public ll_status_t LINReadDirect(out byte[] aReadBuffer, byte iCount, ushort uTimeout)
        {
            aReadBuffer = new byte[iCount];
            if (!directMode)
            {
                return ll_status_t.ll_status_ll_operation_not_allowed;
            }
            int n = SimLinBus_read(C_BUS_LISTENER, aReadBuffer, iCount, uTimeout);
            return n == iCount ? ll_status_t.ll_status_success : ll_status_t.ll_status_ll_timeout;
        }

        /// <summary>As master: sends the frame (break, sync, PID, data, checksum) at once.</summary>
        public ll_status_t LINSendJumboPacket(byte bAddress, byte[] aSendBuffer)
        {
            if (!connected || linMode != ll_lin_mode.LIN_MASTER_MODE)
            {
                return connected ? ll_status_t.ll_status_ll_operation_not_allowed : ll_status_t.ll_status_not_connected;
            }
            SendHeaderAndData(bAddress, aSendBuffer);
            Raise(LINJumboCompleteCBEvent, nameof(LINJumboCompleteCBEvent), new LINJumboComplete());
            return ll_status_t.ll_status_success;
        }

        /// <summary>
        /// As master the packet is sent (direction out) or requested (direction in) at once and
        /// reported by the LIN response event, under the frame identifier it was given (0..63, as
        /// the callers compare it); as slave it is kept as the answer to its PID (direction out)
        /// or its PID's frames are reported (direction in) until the packet is removed.
        /// </summary>
        public ll_status_t LINAddResponseToPacket(byte bAddress, ll_lin_msg_direction ll_Direction, byte[] aSendBuffer, byte bPersistent)
        {
            if (!connected)
            {
                return ll_status_t.ll_status_not_connected;
            }
            if (bAddress > 0x3F || aSendBuffer == null)
            {
                return ll_status_t.ll_status_invalid_parameter;
            }
            if (linMode == ll_lin_mode.LIN_SLAVE_MODE)
            {
                lock (linSlaveResponses)
                {
                    if (ll_Direction == ll_lin_msg_direction.LIN_MSG_DIR_IN) linSlaveReceived.Add(bAddress);
                    else linSlaveResponses[bAddress] = (byte[])aSendBuffer.Clone();
                }
                StartSlave();
                return ll_status_t.ll_status_success;
            }
            byte pid = ProtectedId(bAddress);
            if (ll_Direction == ll_lin_msg_direction.LIN_MSG_DIR_OUT)
            {
                SendHeaderAndData(bAddress, aSendBuffer);
                Raise(LINResponseCBEvent, nameof(LINResponseCBEvent), new LINResponse { pid = bAddress, data = (byte[])aSendBuffer.Clone(), length = (byte)aSendBuffer.Length });
                return ll_status_t.ll_status_success;
            }
            // header only, then whatever a slave answers: up to 8 data bytes and the checksum
            byte[] frame = Listen(() => { SimLinBus_break(); SimLinBus_write(new byte[] { C_SYNC, pid }, 2); }, 2 + 9);
            if (frame.Length > 3)
            {
                byte[] data = frame.Skip(2).Take(frame.Length - 3).ToArray();
                if (Checksum(pid, data) != frame[frame.Length - 1])
                {
                    Raise(LINCrcMissmatchCBEvent, nameof(LINCrcMissmatchCBEvent), pid);
                }
                else
                {
                    Raise(LINResponseCBEvent, nameof(LINResponseCBEvent), new LINResponse { pid = bAddress, data = data, length = (byte)data.Length });
                }
            }
            return ll_status_t.ll_status_success;
        }

        public ll_status_t LINRemoveResponseToPacket(byte bAddress)
        {
            lock (linSlaveResponses)
            {
                linSlaveResponses.Remove(bAddress);
                linSlaveReceived.Remove(bAddress);
            }
            return connected ? ll_status_t.ll_status_success : ll_status_t.ll_status_not_connected;
        }

        public ll_status_t LINSendWakeUpPulse(byte bDuration)
        {
            if (!connected)
            {
                return ll_status_t.ll_status_not_connected;
            }
            SimLinBus_break();
            Raise(LINWakeUpCompleteCBEvent, nameof(LINWakeUpCompleteCBEvent), new LINWakeUp());
            return ll_status_t.ll_status_success;
        }

        private void StartSlave()
        {
            if (linSlaveListening || directMode)
            {
                return;
            }
            SimLinBus_attach(C_BUS_LISTENER, 1);
            linSlaveListening = true;
            linSlave = new Thread(SlaveListen) { IsBackground = true, Name = "LOGIClink LIN slave" };
            linSlave.Start();
        }

        private void StopSlave()
        {
            if (!linSlaveListening)
            {
                return;
            }
            linSlaveListening = false;
            linSlave.Join(1000);
            SimLinBus_attach(C_BUS_LISTENER, 0);
        }

        /// <summary>
        /// LIN slave mode: follows the bus byte by byte (sync, protected identifier, data and
        /// checksum; a pause of 10 ms ends a frame), answers a header whose ID has a response with
        /// that response and its checksum, and reports the frame of an ID to receive.
        /// </summary>
        private void SlaveListen()
        {
            byte[] b = new byte[1];
            var frame = new List<byte>();
            int state = 0, echo = 0;   // 0 idle, 1 sync seen, 2 receiving a frame, 3 our own answer coming back
            byte pid = 0;
            while (linSlaveListening)
            {
                if (SimLinBus_read(C_BUS_LISTENER, b, 1, 10) != 1)
                {
                    if (state == 2 && frame.Count > 1) SlaveReceived(pid, frame);
                    state = 0;
                    continue;
                }
                switch (state)
                {
                    case 0:
                        state = b[0] == C_SYNC ? 1 : 0;
                        break;
                    case 1:
                        pid = b[0];
                        byte id = (byte)(pid & 0x3F);
                        byte[] answer;
                        bool receive;
                        lock (linSlaveResponses)
                        {
                            linSlaveResponses.TryGetValue(id, out answer);
                            receive = linSlaveReceived.Contains(id);
                        }
                        frame.Clear();
                        state = ProtectedId(id) != pid ? (b[0] == C_SYNC ? 1 : 0) : answer != null ? 3 : receive ? 2 : 0;
                        if (state == 3)
                        {
                            byte[] response = answer.Concat(new[] { Checksum(pid, answer) }).ToArray();
                            echo = response.Length;
                            SimLinBus_write(response, response.Length);
                        }
                        break;
                    case 2:
                        frame.Add(b[0]);
                        if (frame.Count == 9)
                        {
                            SlaveReceived(pid, frame);
                            state = 0;
                        }
                        break;
                    case 3:
                        state = --echo > 0 ? 3 : 0;
                        break;
                }
            }
        }

        /// <summary>A frame of an ID to receive: data and checksum, reported by the LIN response or the checksum event.</summary>
        private void SlaveReceived(byte pid, List<byte> frame)
        {
            byte[] data = frame.Take(frame.Count - 1).ToArray();
            if (Checksum(pid, data) != frame[frame.Count - 1])
            {
                Raise(LINCrcMissmatchCBEvent, nameof(LINCrcMissmatchCBEvent), pid);
                return;
            }
            Raise(LINResponseCBEvent, nameof(LINResponseCBEvent), new LINResponse { pid = (byte)(pid & 0x3F), data = data, length = (byte)data.Length });
        }

        private void SendHeaderAndData(byte bAddress, byte[] data)
        {
            byte pid = ProtectedId(bAddress);
            byte[] frame = new byte[] { C_SYNC, pid }.Concat(data ?? new byte[0]).Concat(new[] { Checksum(pid, data ?? new byte[0]) }).ToArray();
            Listen(() => { SimLinBus_break(); SimLinBus_write(frame, frame.Length); }, frame.Length);
        }

        /// <summary>Puts bytes on the bus and collects up to count bytes that come over it (its own echo included).</summary>
        private byte[] Listen(Action send, int count)
        {
            if (!directMode)
            {
                SimLinBus_attach(C_BUS_LISTENER, 1);
            }
            try
            {
                send();
                byte[] buf = new byte[count];
                int n = SimLinBus_read(C_BUS_LISTENER, buf, count, (int)Math.Max(20, 1000 * 10 * count * 2 / Math.Max(1, linBaudRate)));
                return buf.Take(Math.Max(0, n)).ToArray();
            }
            finally
            {
                if (!directMode)
                {
                    SimLinBus_attach(C_BUS_LISTENER, 0);
                }
            }
        }

        private static byte ProtectedId(byte id)
        {
            int p0 = (id ^ (id >> 1) ^ (id >> 2) ^ (id >> 4)) & 1;
            int p1 = ~((id >> 1) ^ (id >> 3) ^ (id >> 4) ^ (id >> 5)) & 1;
            return (byte)((id & 0x3F) | (p0 << 6) | (p1 << 7));
        }

        /// <summary>Enhanced LIN checksum (over PID and data).</summary>
        private static byte Checksum(byte pid, byte[] data)
        {
            int sum = pid;
            foreach (byte b in data)
            {
                sum += b;
                if (sum > 0xFF) sum -= 0xFF;
            }
            return (byte)~sum;
        }
        #endregion
    }
}
