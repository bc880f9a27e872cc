/*
 * Wraps one Communication object in a COM-visible class so VB6 programs can open and close a port,
 * list COM ports, detect and initialise a control box, and read or write its EEPROM, version and
 * production data. Every method shares that one object, so a port opened or a box initialised by
 * one call is what later calls work with. Calls that return an SCommunicationError are flattened
 * to an int by ToInteger. Failures in the string-returning calls become fallback strings instead
 * of errors.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.UART.CB;
using GarroVik.Communication.Wrapper.Base.DataTypes;

namespace GarroVik.Communication
{
    /// <summary>
    /// COM interface for the VB6 production programs (ported from ComProductionInterfaceVB6.2.vb, the
    /// fuller of its two copies; same class, interface and event ids): open / close a COM port, list
    /// the COM ports, find and initialise the control box, and read / write its EEPROM, version and
    /// production data through <see cref="Communication"/>. Calls that returned an Integer return 0
    /// (or the byte count) on success and the negative <see cref="ECommunicationError"/> otherwise.
    /// </summary>
    [ComVisible(true)]
    [Guid(ClassId)]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class ComProductionInterfaceVB6
    {
        /// <summary>
        /// ClassId is the value of the class's Guid attribute, so changing it changes the COM class
        /// identity that registered clients look up.
        /// </summary>
        public const string ClassId = "24A6D074-79E5-4d67-9A5D-3669B54D6D20";
        public const string InterfaceId = "7E7157B8-413D-423e-9CFA-91B2EA7F5862";
        public const string EventsId = "2EF3433E-DCF7-4928-A769-78CDFF791AD2";

        /// <summary>
        /// The single Communication object that all members delegate to; its port and control box
        /// state carries over from call to call.
        /// </summary>
        private readonly Communication oComm;

        public ComProductionInterfaceVB6()
        {
            this.oComm = new Communication();
            // With an existing port of type SERIALPORT, the starting box is an
            // UnknownXCPOnUARTControlbox bound to that port; with no port or another port type it
            // is a plain ControlBox. Either way ControlBoxes holds exactly one box after
            // construction.
            if (this.oComm.SerialPort != null && this.oComm.SerialPort.PortType == EPortType.SERIALPORT)
            {
                this.oComm.ControlBoxes = new List<ControlBox> { new UnknownXCPOnUARTControlbox(this.oComm.SerialPort) };
            }
            else
            {
                this.oComm.ControlBoxes = new List<ControlBox> { new ControlBox() };
            }
        }

        /// <summary>
        /// Errors map to their error code cast to int, and successes to the count of affected bytes
        /// or elements. For example, a successful one-byte WriteSingleByte returns 1.
        /// </summary>
        private static int ToInteger(SCommunicationError oError)
        {
            return oError.IsError ? (int)oError.ErrorCode : oError.AffectedDataBytesOrElements;
        }

        #region Port

        public int SerialPortOpen(int iPortNumber)
        {
            // The number is only prefixed, so 3 opens "COM3"; the value is not range-checked.
            return ToInteger(this.oComm.Open("COM" + iPortNumber));
        }

        public int SerialPortClose()
        {
            return ToInteger(this.oComm.Close());
        }

        public bool SerialPortIsOpen()
        {
            return this.oComm.PortIsOpen;
        }

        /// <summary>The COM ports, sorted by number, separated by commas.</summary>
        public string GetAvailableCOMPorts()
        {
            return string.Join(",", GetAvailableCOMPortsArray());
        }

        /// <summary>
        /// The COM ports Windows (WMI Win32_SerialPort) lists, sorted by number; where WMI answers
        /// nothing (Mono), the ports System.IO.Ports names.
        /// </summary>
        public string[] GetAvailableCOMPortsArray()
        {
            // Keying by port number sorts numerically, so COM10 comes after COM9 rather than after
            // COM1 as a string sort would put it. ContainsKey guards against duplicates, since Add
            // would throw on them.
            var slPorts = new SortedList<int, string>();
            try
            {
                using (var oSearcher = new System.Management.ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_SerialPort"))
                {
                    foreach (System.Management.ManagementBaseObject oQuery in oSearcher.Get())
                    {
                        string sPort = oQuery["DeviceID"].ToString();
                        // Substring(3) assumes a three-character prefix before the number; a
                        // DeviceID whose remainder does not parse is skipped silently.
                        if (int.TryParse(sPort.Substring(3), out int iNumber) && !slPorts.ContainsKey(iNumber))
                        {
                            slPorts.Add(iNumber, sPort);
                        }
                    }
                }
            }
            catch (Exception oEx)
            {
                // The failure is only printed to debug output. The fallback below runs only if no
                // port had been collected before the exception.
                System.Diagnostics.Debug.Print(oEx.ToString());
            }
            if (slPorts.Count == 0)
            {
                try
                {
                    foreach (string sPort in System.IO.Ports.SerialPort.GetPortNames())
                    {
                        // Here the prefix is checked case-insensitively before Substring(3), so
                        // names such as "/dev/ttyS0" are skipped rather than parsed.
                        if (sPort.StartsWith("COM", StringComparison.OrdinalIgnoreCase) && int.TryParse(sPort.Substring(3), out int iNumber) && !slPorts.ContainsKey(iNumber))
                        {
                            slPorts.Add(iNumber, sPort);
                        }
                    }
                }
                catch (Exception oEx)
                {
                    System.Diagnostics.Debug.Print(oEx.ToString());
                }
            }
            // Values come out in key order, which gives the sorted array; it is empty when neither
            // source yielded a port.
            return new List<string>(slPorts.Values).ToArray();
        }

        /// <summary>Opens and closes the port: true when it could be opened.</summary>
        public bool IsCOMPortAvailable(string strCOMPort)
        {
            bool bIsOpen = false;
            try
            {
                // This overwrites the shared port name and does not restore it, and the finally
                // block closes the port. A probe therefore leaves this instance closed even if a
                // port was open before.
                this.oComm.PortName = strCOMPort;
                this.oComm.Open();
                bIsOpen = this.oComm.PortIsOpen;
            }
            catch (Exception)
            {
                bIsOpen = false;
            }
            finally
            {
                try
                {
                    // Errors from Close are swallowed so the probe result is still returned.
                    this.oComm.Close();
                }
                catch (Exception)
                {
                }
            }
            return bIsOpen;
        }

        #endregion

        #region Control box detection

        public EDevice GetConnectedDevice(bool bFastMode = false)
        {
            return this.oComm.GetConnectedDevice(bFastMode);
        }

        public EDevice GetConnectedDeviceFromClass(EDeviceClasses oDeviceClass, bool bFastMode = false)
        {
            // The out flag reported by Communication is discarded.
            return this.oComm.GetConnectedDevice(oDeviceClass, bFastMode, out bool _);
        }

        public bool InitControlbox(EDevice oDeviceType)
        {
            // Uses StructVersionInfo(true), the same value GetControlboxInfo returns when reading
            // the version fails.
            return InitControlbox(oDeviceType, new StructVersionInfo(true));
        }

        /// <summary>Initialises the box class for the device; false for none and the placeholder (Unknown*) devices.</summary>
        public bool InitControlbox(EDevice oDeviceType, StructVersionInfo SVersionInfo)
        {
            // The device is always handed to Communication first; the switch only chooses the
            // return value. A placeholder device is therefore still initialised but reported as
            // false.
            this.oComm.InitControlbox(oDeviceType, SVersionInfo);
            switch (oDeviceType)
            {
                case EDevice.None:
                case EDevice.Unknown:
                case EDevice.UnknownXCP:
                case EDevice.UnknownXCPOnCAN:
                case EDevice.UnknownLogicX:
                case EDevice.UnknownCBXX:
                case EDevice.UnknownTestDevice:
                case EDevice.UnknownHandsetDevice:
                    return false;
                default:
                    return true;
            }
        }

        #endregion

        #region Control box

        public bool IsAlive()
        {
            return this.oComm.ControlBox.IsAlive();
        }

        /// <summary>The CBC RENLATIX wake-up burst (serial ports only).</summary>
        public bool SendWakeUpBurst()
        {
            try
            {
                // Any exception, including one from a null SerialPort, yields false, and so does a
                // non-serial port type without sending anything.
                if (this.oComm.SerialPort.PortType == EPortType.SERIALPORT)
                {
                    return new CBCRenlatix(this.oComm.SerialPort).SendBurst();
                }
            }
            catch (Exception)
            {
            }
            return false;
        }

        public int Connect()
        {
            return ToInteger(this.oComm.ControlBox.Connect());
        }

        public int Disconnect()
        {
            return ToInteger(this.oComm.ControlBox.Disconnect());
        }

        public string GetFirmwareVersion()
        {
            // Each of these three getters queries the box through GetVersion again. On an error
            // they fall back to "0.0.0", "Unknown" or a new StructVersionInfo(true).
            return this.oComm.ControlBox.GetVersion(out StructVersionInfo oVersionInfo).IsError ? "0.0.0" : oVersionInfo.FirmwareVersion.ToString();
        }

        public string GetStationID()
        {
            return this.oComm.ControlBox.GetVersion(out StructVersionInfo oVersionInfo).IsError ? "Unknown" : oVersionInfo.DeviceName;
        }

        public StructVersionInfo GetControlboxInfo()
        {
            return this.oComm.ControlBox.GetVersion(out StructVersionInfo oVersionInfo).IsError ? new StructVersionInfo(true) : oVersionInfo;
        }

        /// <summary>EEPROM bytes as a hex string, the last byte first (as the VB code built it); empty on an error.</summary>
        public string Read(int iEepromaddress, int iLength)
        {
            if (this.oComm.ControlBox.Read(out byte[] aData, iEepromaddress, iLength).IsError || aData == null)
            {
                return string.Empty;
            }
            string sResult = string.Empty;
            foreach (byte b in aData)
            {
                // Prepending reverses the byte order: bytes 0x12 then 0x34 give "3412".
                sResult = b.ToString("X2") + sResult;
            }
            return sResult;
        }

        public int WriteSingleByte(int iEepromaddress, byte btData)
        {
            return ToInteger(this.oComm.ControlBox.Write(new[] { btData }, iEepromaddress, 1));
        }

        public int Write(int iEepromaddress, byte[] btData)
        {
            // The length comes from btData, so a null array throws here before the box is reached.
            return ToInteger(this.oComm.ControlBox.Write(btData, iEepromaddress, btData.Length));
        }

        #endregion

        #region Production data

        public string ReadProductionData()
        {
            // A read error collapses to an empty string, which a caller cannot tell apart from
            // empty production data.
            return this.oComm.ControlBox.ReadProductionData(out string sData).IsError ? string.Empty : sData;
        }

        public int WriteProductionData(string sProductionDataString)
        {
            return ToInteger(this.oComm.ControlBox.WriteProductionData(sProductionDataString));
        }

        #endregion
    }
}
