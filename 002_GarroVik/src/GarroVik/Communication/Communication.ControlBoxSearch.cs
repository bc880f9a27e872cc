#region using directives
using System;
using System.Collections.Generic;
using System.Threading;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.CAN.Base;
using GarroVik.Communication.CAN.CB;
using GarroVik.Communication.LIN.Base;
using GarroVik.Communication.LIN.CB;
using GarroVik.Communication.Wrapper;
using GarroVik.Communication.Wrapper.Interfaces;
using Timer = System.Timers.Timer;
#endregion
namespace GarroVik.Communication
{
    /// <summary>
    /// GARROVIK communication interface.
    /// </summary>
    public partial class Communication : IDeviceDetection
    {
        /// <summary>
        /// Looks for the com port with a connected XCPOnCAN Controlbox.
        /// </summary>
        /// <param name="oFirmwareVersion">The firmware version.</param>
        /// <param name="oLimit2DeviceClass">The class to limit the search result. (optional)</param>
        /// <returns>
        /// The com port of the connected Controlbox.
        /// </returns>
        public string GetComPortOfConnectedXCPControlbox(out StructVersionInfo oFirmwareVersion, EDeviceClasses oLimit2DeviceClass = EDeviceClasses.XCPDevices | EDeviceClasses.XCPOnCANDevices)
        {
            // This is only a placeholder. The search always replaces it through its out parameter.
            List<StructVersionInfo> lstFirmwareVersion = new List<StructVersionInfo>();
            // This default is what callers see when no controlbox answers or the search throws
            // before any version is found.
            oFirmwareVersion = new StructVersionInfo(true);
            try
            {
                // The default limit combines the XCPDevices and XCPOnCANDevices flags, so both
                // plain XCP and XCPOnCAN boxes are accepted unless the caller narrows it.
                return this.GetComPortOfConnectedControlbox(oLimit2DeviceClass, out lstFirmwareVersion);
            }
            finally
            {
                // This finally block runs even when the search throws. The first reported version
                // is copied out whenever the list holds at least one entry, so on failure the
                // caller keeps the default set above.
                if (lstFirmwareVersion?.Count > 0)
                {
                    oFirmwareVersion = lstFirmwareVersion[0];
                }
            }
        }

        /// <summary>
        /// Looks for the com port with a connected XCPOnCAN Controlbox.
        /// </summary>
        /// <param name="lstFirmwareVersion">The controlbox version info</param>
        /// <param name="oLimit2DeviceClass">The class to limit the search result. (optional)</param>
        /// <returns>
        /// The com port of the connected Controlbox.
        /// </returns>
        public string GetComPortOfConnectedXCPControlbox(out List<StructVersionInfo> lstFirmwareVersion, EDeviceClasses oLimit2DeviceClass = EDeviceClasses.XCPDevices | EDeviceClasses.XCPOnCANDevices)
        {
            return this.GetComPortOfConnectedControlbox(oLimit2DeviceClass, out lstFirmwareVersion);
        }

        /// <summary>
        /// Looks for the com port with a connected XCPOnCAN controlbox.
        /// </summary>
        /// <param name="oFirmwareVersion">The firmware version info.</param>
        /// <param name="sComPort">The com port to be used.</param>
        /// <param name="oLimit2DeviceClass">The class to limit the search result. (optional)</param>
        /// <returns>
        /// The com port of the connected controlbox.
        /// </returns>
        public string GetComPortOfConnectedXCPControlbox(out StructVersionInfo oFirmwareVersion, string sComPort, EDeviceClasses oLimit2DeviceClass = EDeviceClasses.XCPDevices | EDeviceClasses.XCPOnCANDevices)
        {
            List<StructVersionInfo> lstFirmwareVersion = new List<StructVersionInfo>();
            
            oFirmwareVersion = new StructVersionInfo(true);
            try
            {
                return this.GetComPortOfConnectedControlbox(oLimit2DeviceClass, out lstFirmwareVersion, sComPort);
            }
            finally
            {
                // This has no null check, unlike the overload without a port. It relies on the
                // search always assigning a non-null list.
                if (lstFirmwareVersion.Count > 0)
                {
                    oFirmwareVersion = lstFirmwareVersion[0];
                }              
            }
        }

        /// <summary>
        /// Looks for the com port with a connected XCPOnCAN controlbox.
        /// </summary>
        /// <param name="lstFirmwareVersion">List of firmware version infos.</param>
        /// <param name="sComPort">The com port to be used.</param>
        /// <param name="oLimit2DeviceClass">The class to limit the search result. (optional)</param>
        /// <returns>
        /// The com port of the connected Controlbox.
        /// </returns>
        public string GetComPortOfConnectedXCPControlbox(out List<StructVersionInfo> lstFirmwareVersion, string sComPort, EDeviceClasses oLimit2DeviceClass = EDeviceClasses.XCPDevices | EDeviceClasses.XCPOnCANDevices)
        {
            return this.GetComPortOfConnectedControlbox(oLimit2DeviceClass, out lstFirmwareVersion, sComPort);
        }

        /// <summary>
        /// Looks for the com port of a connected controlbox of the given device class.
        /// </summary>
        /// <param name="oDeviceClass">Limits the search on devices of a special device class.</param>
        /// <param name="lstFirmwareVersion">The firmware version info.</param>
        /// <param name="sComPort">The com port to be used.</param>
        /// <returns>
        /// The com port of the found controlbox.
        /// </returns>
        public string GetComPortOfConnectedControlbox(EDeviceClasses oDeviceClass, out List<StructVersionInfo> lstFirmwareVersion, string sComPort = "")
        {
            SCommunicationError sCommError = new SCommunicationError(ECommunicationError.NONE);
            bool success;

            string[] aComPorts;
            string sSerialPort = "";

            // save the current activated port to reset the port at the end
            if (SerialPort.IsOpen)
            {
                sSerialPort = SerialPort.PortName;
                try
                {
                    SerialPort.Close();
                }
                catch (Exception)
                {
                }
            }
            lstFirmwareVersion = new List<StructVersionInfo>();


            // A null or empty port name means every port the system reports is scanned. Otherwise
            // only the given port is tried.
            if (String.IsNullOrEmpty(sComPort))
            {
                // SerialPort.GetPortNames gives no guaranteed order. Together with the reverse
                // loop below, which port wins when several boxes are connected depends on that
                // order.
                aComPorts = SerialPort.GetPortNames();
            }
            else
            {
                aComPorts = new[] { sComPort };
            }
            // Ports are tried from the last entry to the first, and the first one with a detected
            // device is returned. With ports {A, B, C}, C is tried first.
            for (int i = aComPorts.Length - 1; i >= 0; i--)
            {
                try
                {
                    // A port that fails to open is skipped without logging, and the loop moves on.
                    sCommError = Open(aComPorts[i]);
                    if (sCommError.IsError == false)
                    {
                        success = false;
                        // get connected device
                        bool bPortBroken;
                        EDevice oConnectedDevice = GetConnectedDevice(oDeviceClass, false, out bPortBroken);

                        // Get FW versions
                        List<StructVersionInfo> lstFWVersion = new List<StructVersionInfo>();
                        // Versions are taken from ControlBoxes after detection, in list order.
                        // They are kept only if a real device was found.
                        this.ControlBoxes.ForEach(o => lstFWVersion.Add(o.ControlboxVersionInfo));

                        // Both None and Unknown count as no device, so the port is rejected and
                        // the collected versions are dropped.
                        if (oConnectedDevice != EDevice.None && oConnectedDevice != EDevice.Unknown)
                        {
                            ShowAndLogDebugMessage("Device detected!", EDebugLevel.INFORMATION);
                            success = true;
                            lstFirmwareVersion = lstFWVersion;
                        }
                        else
                        {
                            ShowAndLogDebugMessage("NO device detected!", EDebugLevel.WARNING);
                            success = false;
                            // The list is reset so a failed port cannot leave versions from an
                            // earlier candidate in the result.
                            lstFirmwareVersion = new List<StructVersionInfo>();
                        }
                        // The port is closed even on success. The caller receives only the name
                        // and must open it again. The previously open port is not restored in this
                        // case.
                        Close();

                        if (success)
                        {
                            return aComPorts[i];
                        }
                    }
                }
                catch (Exception)
                {
                    // Any exception while probing one port is swallowed. Closing is attempted so
                    // the next port can be opened, and the loop continues.
                    try
                    {
                        Close();
                    }
                    catch (Exception)
                    {
                    }
                }
            }

            // reset port (if the search was unsuccessful)
            if (!String.IsNullOrEmpty(sSerialPort))
            {
                try
                {
                    sCommError = Open(sSerialPort);
                }
                catch (Exception)
                {
                }
            }

            // An empty string means no controlbox was found. The firmware list is then empty.
            return "";
        }        

        /// <summary>
        /// Initializes the controlbox.
        /// </summary>
        /// <param name="oDeviceType">Type of the device.</param>
        /// <param name="aSlaveAddress">The slave address.</param>
        /// <param name="SVersionInfo">The version info.</param>
        /// <returns>The detected controlboxes.</returns>
        internal List<ControlBox> InitControlbox(EDevice oDeviceType, Byte[] aSlaveAddress, StructVersionInfo SVersionInfo)
        {
            switch (oDeviceType)
            {
                case EDevice.LOGICdrive:
                    ShowAndLogDebugMessage("LOGICdrive detected.", EDebugLevel.INFORMATION);
                    // The first two slave address bytes become the send address and the next two
                    // the receive address. aSlaveAddress must therefore hold at least four bytes,
                    // or indexing throws.
                    SVersionInfo.SendAddress = new byte[] { aSlaveAddress[0], aSlaveAddress[1] };
                    SVersionInfo.ReceiveAddress = new byte[] { aSlaveAddress[2], aSlaveAddress[3] };
                    ControlBoxes.Add(new LOGICdrive(SerialPort)
                    {
                        ControlboxVersionInfo = SVersionInfo
                    });
                    break;
                case EDevice.LOGICdrive_KB:
                    ShowAndLogDebugMessage("LOGICdrive-KB detected.", EDebugLevel.INFORMATION);
                    SVersionInfo.SendAddress = new byte[] { aSlaveAddress[0], aSlaveAddress[1] };
                    SVersionInfo.ReceiveAddress = new byte[] { aSlaveAddress[2], aSlaveAddress[3] };
                    ControlBoxes.Add(new LOGICdriveKB(SerialPort)
                    {
                        ControlboxVersionInfo = SVersionInfo
                    });
                    break;
                case EDevice.UnknownXCPOnCAN:
                    ShowAndLogDebugMessage("Unknown XCPOnCAN device detected.", EDebugLevel.INFORMATION);
                    SVersionInfo.SendAddress = new Byte[] { aSlaveAddress[0], aSlaveAddress[1] };
                    SVersionInfo.ReceiveAddress = new Byte[] { aSlaveAddress[2], aSlaveAddress[3] };
                    ControlBoxes.Add(new UnknownXCPOnCANControlbox(SerialPort)
                    {
                        ControlboxVersionInfo = SVersionInfo
                    });
                    break;
                // These device types take no addresses from aSlaveAddress, so the version info is
                // stored as passed in.
                case EDevice.Dynamic_Motion:
                    ShowAndLogDebugMessage("DMS/LOGICdrive2.0 detected.", EDebugLevel.INFORMATION);
                    ControlBoxes.Add(new DynamicMotion(SerialPort)
                    {
                        ControlboxVersionInfo = SVersionInfo
                    });
                    break;
                case EDevice.DMDinline:
                    ShowAndLogDebugMessage("DMinline detected.", EDebugLevel.INFORMATION);
                    ControlBoxes.Add(new DynamicMotion2(SerialPort)
                    {
                        ControlboxVersionInfo = SVersionInfo
                    });
                    break;
                case EDevice.UnknownXCPOnLIN:
                    ShowAndLogDebugMessage("Unknown XCPOnLIN device detected.", EDebugLevel.INFORMATION);
                    ControlBoxes.Add(new UnknownXCPOnLINControlbox(SerialPort)
                    {
                        ControlboxVersionInfo = SVersionInfo
                    });
                    break;
                default:
                    // Unlike the other cases, this replaces the whole ControlBoxes list with the
                    // result of the two-argument overload instead of appending to it.
                    ControlBoxes = InitControlbox(oDeviceType, SVersionInfo);
                    break;
            }

            // The null-conditional check tolerates a null list from the overload above. A single
            // entry needs no sorting.
            if (ControlBoxes?.Count > 1)
            {
                // Boxes are ordered ascending by UniqueDeviceIdentifier, so the first firmware
                // version reported by the search belongs to the lowest identifier. List.Sort is
                // not stable, so boxes with equal identifiers may swap places.
                ControlBoxes.Sort((x,y) => x.ControlboxVersionInfo.UniqueDeviceIdentifier.CompareTo(y.ControlboxVersionInfo.UniqueDeviceIdentifier));
            }

            // The shared ControlBoxes list itself is returned, not a copy, so changes by the
            // caller affect this instance.
            return ControlBoxes;
        }
    }
}
