/*
 * Works out which kind of device answers on the serial link oSerial, with one probe method per
 * device family. Each method checks that the port is open, builds a probe ControlBox for its
 * family, connects, checks that the device is alive and reads its version. It then maps the
 * reported name or GetDeviceType result to an EDevice and calls InitControlbox before returning.
 * None means nothing usable answered. Unknown, or a family-specific Unknown value, means a device
 * answered but was not recognised. The XCP-on-CAN method handles several boxes at once and
 * rebuilds ControlBoxes.
 */
using GarroVik.Communication.Accessory;
using GarroVik.Communication.Base.Accessory;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.CAN.Accessory;
using GarroVik.Communication.CAN.Base;
using GarroVik.Communication.Legacy;
using GarroVik.Communication.UART.Accessory;
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.UART.CB;
using GarroVik.Communication.Wrapper.Adapter;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.Collections.Generic;
using System.Management;
using System.Runtime.Serialization.Json;
using System.Security.Cryptography;

namespace GarroVik.Communication
{
    public partial class Communication : IDeviceDetection
    {
        #region Private querries

        /// <summary>
        /// Enumerates the XCP slaves on the CAN bus and probes each one. It returns their common
        /// device type, UnknownXCPOnCAN when the types differ or the first box is unrecognised, and
        /// None when nothing answers. oDeviceDetectionError is whatever Search4Slaves reports.
        /// </summary>
        private EDevice GetConnectedXCPOnCANDevice(out EMultiDeviceErrors oDeviceDetectionError, bool bFastMode = false)
        {
            SCommunicationError oCommErr;
            ControlBox oCB;
            StructVersionInfo oCBVer = new StructVersionInfo(true);
            // Each entry holds four bytes: a two-byte send address followed by a two-byte receive
            // address.
            List<byte[]> oArbitrationIDList = new List<byte[]>();
            int nDeviceCount = 0;
            // oFirstDevice is set only from index 0, and every later identified box is compared
            // against it.
            EDevice oFirstDevice = EDevice.None;
            bool bAllDevicesEqual = true;

            oDeviceDetectionError = EMultiDeviceErrors.NONE;

            // The port type is checked before any progress report, so other port types return None
            // without an UpdateCommInfo call.
            if (oSerial.PortType != EPortType.USB2LOGICDRIVE)
                return EDevice.None;

            UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION, "XCP CAN", "");
            if (oSerial.IsOpen == false)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            // Search4Slaves fills the ID list, and its error value carries the slave count.
            oCommErr = UnknownXCPOnCANControlbox.Search4Slaves(out oArbitrationIDList, oSerial, out oDeviceDetectionError);
            if (oCommErr.IsError)
            {
                UpdateCommInfo(ECommInfoUpdate.NO_DEVICE_DETECTED, "XCP CAN", "");
                return EDevice.None;
            }

            // The count comes from AffectedDataBytesOrElements, not from the list length, and the
            // loop indexes the list up to that count.
            nDeviceCount = oCommErr.AffectedDataBytesOrElements;
            if (nDeviceCount < 1) return EDevice.None;

            ShowAndLogDebugMessage("Testing for XCPOnCAN type of control-box...", EDebugLevel.INFORMATION);

            // The list is replaced before probing, so boxes from an earlier detection are not kept
            // in ControlBoxes.
            ControlBoxes = new List<ControlBox>();
            try
            {
                for (int i = 0; i < nDeviceCount; i++)
                {
                    // Example: an entry {0x01, 0x02, 0x03, 0x04} gives SendAddress {0x01, 0x02}
                    // and ReceiveAddress {0x03, 0x04}, which the probe box below receives through
                    // ControlboxVersionInfo.
                    oCBVer.SendAddress = new byte[] { oArbitrationIDList[i][0], oArbitrationIDList[i][1] };
                    oCBVer.ReceiveAddress = new byte[] { oArbitrationIDList[i][2], oArbitrationIDList[i][3] };

                    oCB = new UnknownXCPOnCANControlbox(oSerial) { ControlboxVersionInfo = oCBVer };
                    oCB.Connect();

                    // bFastMode selects IsOnline instead of IsAlive, and either check gates the
                    // version readout for this index.
                    bool bAlive = false;
                    if (bFastMode)
                        bAlive = oCB.IsOnline();
                    else
                        bAlive = oCB.IsAlive();

                    if (bAlive == true)
                    {
                        UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "XCP CAN", i.ToString());

                        // A box that is alive but fails GetVersion is skipped and does not take
                        // part in the type comparison.
                        oCommErr = oCB.GetVersion(out oCBVer);
                        if (!oCommErr.IsError)
                        {
                            EDevice oCurrentDevice = oCB.GetDeviceType(oCB, oCBVer);

                            // The arbitration ID overload is used here. It runs before the Unknown
                            // check, so an unrecognised first box is still initialised.
                            InitControlbox(oCurrentDevice, oArbitrationIDList[i], oCBVer);

                            // Trace: if index 0 does not answer, oFirstDevice stays None. Any
                            // later identified box then differs, so the result is UnknownXCPOnCAN.
                            // If no box answers, the result is None.
                            if (i == 0)
                            {
                                // Returning from inside the try still runs the finally block
                                // below.
                                if (oCurrentDevice == EDevice.Unknown)
                                    return EDevice.UnknownXCPOnCAN;

                                oFirstDevice = oCurrentDevice;
                            }
                            else if (oCurrentDevice != oFirstDevice)
                                bAllDevicesEqual = false;
                        }
                    }
                }
            }
            finally
            {
                // This guarantees that ControlBoxes holds at least one entry after the method
                // ends, whether it returns early or throws. The entry is a plain ControlBox when
                // nothing was added.
                if (ControlBoxes == null || ControlBoxes.Count == 0)
                    ControlBoxes = new List<ControlBox>() { new ControlBox() };
            }

            // Example: boxes 0 and 1 both report the same type, so that type is returned. If box 1
            // reports a different type, UnknownXCPOnCAN is returned instead.
            if (bAllDevicesEqual == false)
                return EDevice.UnknownXCPOnCAN;

            return oFirstDevice;
        }

        /// <summary>
        /// Probes a single XCP box on the UART link. There is no port-type check, and
        /// InitControlbox is called without an address.
        /// </summary>
        private EDevice GetConnectedXCPDevice(bool bFastMode = false)
        {
            SCommunicationError oCommErr;
            ControlBox oCB;

            StructVersionInfo oCBVer = new StructVersionInfo(true);
            EDevice oCurrentDevice;

            UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION, "XCP", "");
            if (oSerial.IsOpen == false)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            ShowAndLogDebugMessage("Testing for XCP type of control-box...", EDebugLevel.INFORMATION);
            oCB = new UnknownXCPOnUARTControlbox(oSerial);

            oCB.Connect();

            bool bAlive = false;
            if (bFastMode)
                bAlive = oCB.IsOnline();
            else
                bAlive = oCB.IsAlive();
            // A silent device is reported as NO_DEVICE_DETECTED, while a device that answers but
            // fails GetVersion is reported as DEVICE_DETECTION_FAILED. Both return None.
            if (bAlive == true)
            {
                UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "XCP", "");

                oCommErr = oCB.GetVersion(out oCBVer);
                if (oCommErr.IsError == false)
                {
                    oCurrentDevice = oCB.GetDeviceType(oCB, oCBVer);

                    // Initialisation happens before an Unknown type is mapped to UnknownXCP, so
                    // the caller sees UnknownXCP but the box was set up with Unknown.
                    InitControlbox(oCurrentDevice, oCBVer);

                    if (oCurrentDevice == EDevice.Unknown)
                        return EDevice.UnknownXCP;

                    return oCurrentDevice;
                }
                else
                {
                    UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION_FAILED, "XCP", "");
                    return EDevice.None;
                }
            }
            else
            {
                UpdateCommInfo(ECommInfoUpdate.NO_DEVICE_DETECTED, "XCP", "");
                return EDevice.None;
            }
        }

        /// <summary>
        /// Probes for a LogicS-family box. No DEVICE_DETECTION progress is reported. When Connect
        /// or IsAlive fails, the method returns None without calling InitControlbox.
        /// </summary>
        private EDevice GetConnectedLogicXDevice()
        {
            SCommunicationError oCommErr;
            ControlBox oCB;

            StructVersionInfo oCBVer = new StructVersionInfo(true);
            EDevice oCurrentDevice = EDevice.None;

            if (oSerial.IsOpen == false)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            ShowAndLogDebugMessage("Testing for LogicS type of control-box...", EDebugLevel.INFORMATION);
            oCB = new UnknownLogicXControlbox(oSerial);

            if (oCB.Connect().IsError == false && oCB.IsAlive() == true)
            {
                oCommErr = oCB.GetVersion(out oCBVer);
                if (oCommErr.IsError == false)
                {
                    // The string switch compares exactly and is case-sensitive. A null DeviceName
                    // also falls to the default branch, giving Unknown.
                    switch (oCBVer.DeviceName)
                    {
                        case "LogicS":
                            oCurrentDevice = EDevice.LogicS;
                            break;
                        case "LogicB":
                            oCurrentDevice = EDevice.LogicB;
                            break;
                        case "LogicK":
                            oCurrentDevice = EDevice.LogicK;
                            break;
                        case "CBX-i":
                            oCurrentDevice = EDevice.CBXI;
                            break;
                        default:
                            oCurrentDevice = EDevice.Unknown;
                            break;
                    }
                }
                else
                    oCurrentDevice = EDevice.None;

                InitControlbox(oCurrentDevice, oCBVer);
            }

            return oCurrentDevice;
        }

        /// <summary>
        /// Follows the same pattern as the LogicS probe, but recognises only the two CBX names. A
        /// version read error gives None, which is still passed to InitControlbox.
        /// </summary>
        private EDevice GetConnectedCBXXDevice()
        {
            SCommunicationError oCommErr;
            ControlBox oCB;

            StructVersionInfo oCBVer = new StructVersionInfo(true);
            EDevice oCurrentDevice = EDevice.None;

            if (oSerial.IsOpen == false)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            ShowAndLogDebugMessage("Testing for CBX-1/CBX-2 type of control-box...", EDebugLevel.INFORMATION);
            oCB = new UnknownCBXXControlbox(oSerial);

            if (oCB.Connect().IsError == false && oCB.IsAlive() == true)
            {
                oCommErr = oCB.GetVersion(out oCBVer);
                if (oCommErr.IsError == false)
                {
                    switch (oCBVer.DeviceName)
                    {
                        case "CBX-1":
                            oCurrentDevice = EDevice.CBX1;
                            break;
                        case "CBX-2":
                            oCurrentDevice = EDevice.CBX2;
                            break;
                        default:
                            oCurrentDevice = EDevice.Unknown;
                            break;
                    }
                }
                else
                    oCurrentDevice = EDevice.None;

                InitControlbox(oCurrentDevice, oCBVer);
            }
            return oCurrentDevice;
        }

        /// <summary>
        /// Probes for the burn-in test device. The error returned by GetVersion is not checked, so
        /// only the reported DeviceName decides the result.
        /// </summary>
        private EDevice GetConnectedTestDevice()
        {
            ControlBox oCB;
            StructVersionInfo oCBVer;
            EDevice oCurrentDevice = EDevice.None;

            UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION, "Test device", "");
            if (oSerial.IsOpen == false)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            ShowAndLogDebugMessage("Testing for TestDevice type of control-box...", EDebugLevel.INFORMATION);
            oCBVer = new StructVersionInfo(true);

            oCB = new TEBurnIn(oSerial);
            if (oCB.Connect().IsError == false && oCB.IsAlive() == true)
            {
                UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "Test device", "");
                oCB.GetVersion(out oCBVer);

                // The match is exact. Any other name, including null, gives Unknown together with
                // a DEVICE_DETECTION_FAILED report.
                if (oCBVer.DeviceName == "TE-BurnIn-Device")
                    oCurrentDevice = EDevice.TE_BURNIN;
                else
                {
                    UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION_FAILED, "Test device", "");
                    oCurrentDevice = EDevice.Unknown;
                }

                InitControlbox(oCurrentDevice, oCBVer);
            }

            return oCurrentDevice;
        }

        /// <summary>
        /// Tries the DORTERIO handset types in a fixed order. Each fallback runs only when the previous
        /// probe could not connect or was not alive. A device that connects but reports an
        /// unexpected name stops the chain with Unknown.
        /// </summary>
        private EDevice GetConnectedDORTERIOHandsetDevice()
        {
            ControlBox oCB;
            StructVersionInfo oCBVer;
            EDevice oCurrentDevice = EDevice.None;
            Version oReqTestedRemoteVersion = new Version(1, 0);
            UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION, "DORTERIO", "");
            if (oSerial.IsOpen == false)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            // The result of this call gates the handset chain. When it is true, the GD32 and HS2
            // probes below are skipped: the && short-circuits, so their Connect is never called.
            // The flag is also passed to the HSTOUCH constructor.
            bool wasUSB2LOGICdriveOpen = USB2LOGICdrive.Connect(oSerial);

            // A null result means no DORTERIO control unit identified itself, and the handset fallbacks
            // are tried instead.
            oCB = UnknownDORTERIOControlUnit.GetIdentifiedDevice(oSerial, out oReqTestedRemoteVersion);

            // A non-null unit whose Connect fails also falls through to the handset probes.
            if (oCB != null && oCB.Connect().IsError == false)
            {
                // The type comes from the identified object itself, and no device-name check is
                // made on this path.
                oCurrentDevice = oCB.GetDeviceTypeEnum();

                UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, oCurrentDevice.ToString(), "");
                oCB.GetVersion(out oCBVer);

                InitControlbox(oCurrentDevice, oCBVer);
            }
            else
            {
                oCB = new HSTouchGD32_UART(oSerial);
                if (wasUSB2LOGICdriveOpen == false && oCB.Connect().IsError == false)
                {
                    UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "DORTERIO HS-FX", "");
                    oCB.GetVersion(out oCBVer);
                    // A null DeviceName is turned into an empty string, so it fails both
                    // comparisons and gives Unknown.
                    string odev = oCBVer.DeviceName ?? "";
                    if (odev == "TOUCH-Handset-Device" || odev == "Touch FX")
                        oCurrentDevice = EDevice.TOUCH_FX_GD32_UART;
                    else
                    {
                        UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION_FAILED, "DORTERIO HS-FX", "");
                        oCurrentDevice = EDevice.Unknown;
                    }

                    InitControlbox(oCurrentDevice, oCBVer);
                }
                else
                {
                    // This probe is reached when the GD32 probe was skipped or its Connect failed.
                    // Like the GD32 probe, it checks Connect only and not IsAlive.
                    oCB = new HSTOUCH2(oSerial);

                    if (wasUSB2LOGICdriveOpen == false && oCB.Connect().IsError == false)
                    {
                        UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "DORTERIO HS2", "");
                        oCB.GetVersion(out oCBVer);
                        string odev = (oCBVer.DeviceName);
                        // A null name simply fails both string comparisons and gives Unknown.
                        if (odev == "TOUCH-Handset-Device" || odev == "HSTOUCH")
                            oCurrentDevice = EDevice.HSTOUCH_UI;
                        else
                        {
                            UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION_FAILED, "DORTERIO HS2", "");
                            oCurrentDevice = EDevice.Unknown;
                        }

                        InitControlbox(oCurrentDevice, oCBVer);
                    }
                    else
                    {
                        ShowAndLogDebugMessage("Testing for TouchDevice type of handset...", EDebugLevel.INFORMATION);
                        // This is the first probe in the chain that can still run when the
                        // USB2LOGICdrive connection reported true. Unlike the two probes before
                        // it, it also requires IsAlive.
                        oCB = new HSTOUCH(oSerial, wasUSB2LOGICdriveOpen);
                        if (oCB.Connect().IsError == false && oCB.IsAlive() == true)
                        {
                            UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "DORTERIO HS", "");
                            oCB.GetVersion(out oCBVer);
                            string odev = (oCBVer.DeviceName);
                            if (odev == "TOUCH-Handset-Device" || odev == "HSTOUCH")
                                oCurrentDevice = EDevice.HSTOUCH;
                            else
                            {
                                UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION_FAILED, "DORTERIO HS", "");
                                oCurrentDevice = EDevice.Unknown;
                            }

                            InitControlbox(oCurrentDevice, oCBVer);
                        }
                        else
                        {
                            ShowAndLogDebugMessage("Testing for HSC-OV type of handset...", EDebugLevel.INFORMATION);
                            oCB = new HSCOV(oSerial);
                            // This probe accepts a successful Connect alone, without an IsAlive
                            // check, before reading the version.
                            if (oCB.Connect().IsError == false)
                            {
                                UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "DORTERIO OV", "");
                                oCB.GetVersion(out oCBVer);
                                if (oCBVer.DeviceName == "HSC-OV")
                                    oCurrentDevice = EDevice.HSCOV;
                                else
                                {
                                    UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION_FAILED, "DORTERIO OV", "");
                                    oCurrentDevice = EDevice.Unknown;
                                }

                                InitControlbox(oCurrentDevice, oCBVer);
                            }
                            else
                            {
                                ShowAndLogDebugMessage("Testing for HSC-LAZ type of handset...", EDebugLevel.INFORMATION);
                                oCB = new HSCLAZ(oSerial);
                                // This is the last fallback. If it fails too, the result stays
                                // None and no NO_DEVICE_DETECTED report is made.
                                if (oCB.Connect().IsError == false && oCB.IsAlive() == true)
                                {
                                    UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "DORTERIO LAZ", "");
                                    oCB.GetVersion(out oCBVer);
                                    if (oCBVer.DeviceName == "HSC-LAZ")
                                        oCurrentDevice = EDevice.HSCLAZ;
                                    else
                                    {
                                        UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION_FAILED, "DORTERIO LAZ", "");
                                        oCurrentDevice = EDevice.Unknown;
                                    }

                                    InitControlbox(oCurrentDevice, oCBVer);
                                }
                            }
                        }
                    }
                }
            }

            return oCurrentDevice;
        }



        /// <summary>
        /// Probes for a single PDP handset found by a slave search. It returns
        /// UnknownPDPHandSetDevice when the handset answers but its type is not recognised.
        /// </summary>
        private EDevice GetConnectedPDPHandsetDevice(out EMultiDeviceErrors oEnumCANError)
        {
            SCommunicationError oCommErr;
            ControlBox oCB;
            StructVersionInfo oCBVer = new StructVersionInfo(true);
            EDevice oCurrentDevice = EDevice.None;

            oEnumCANError = EMultiDeviceErrors.NONE;

            int nNumberOfTunedAccessoryDevices = 0;

            UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION, "PDP", "");
            if (oSerial.IsOpen == false)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            ShowAndLogDebugMessage("Testing for TouchDevice type of pdp handset...", EDebugLevel.INFORMATION);

            // The out count is not used in the decision below. Only the error value's
            // AffectedDataBytesOrElements is checked.
            oCommErr = UnknownPDPHandsetDevice.Search4Slaves(out nNumberOfTunedAccessoryDevices, oSerial, out oEnumCANError);

            // Exactly one slave is required. For example, a count of 0 or 2 both lead to
            // NO_DEVICE_DETECTED and None.
            if (oCommErr.IsError == true || oCommErr.AffectedDataBytesOrElements != 1)
            {
                UpdateCommInfo(ECommInfoUpdate.NO_DEVICE_DETECTED, "PDP", "");
                return EDevice.None;
            }

            oCB = new UnknownPDPHandsetDevice(oSerial);

            // When Connect or IsAlive fails, control reaches the final return with None and no
            // progress report.
            if (oCB.Connect().IsError == false && oCB.IsAlive() == true)
            {
                UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "PDP", "");
                oCommErr = oCB.GetVersion(out oCBVer);
                if (oCommErr.IsError == false)
                {
                    oCurrentDevice = oCB.GetDeviceType(oCB, oCBVer);

                    // Initialisation happens before Unknown is turned into
                    // UnknownPDPHandSetDevice.
                    InitControlbox(oCurrentDevice, oCBVer);

                    if (oCurrentDevice == EDevice.Unknown)
                        return EDevice.UnknownPDPHandSetDevice;

                    return oCurrentDevice;
                }
                else
                {
                    UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION_FAILED, "PDP", "");
                    return EDevice.None;
                }
            }
            return oCurrentDevice;
        }

        /// <summary>
        /// Follows the same steps as the PDP handset probe, but uses the accessory search and probe
        /// class. An unrecognised type becomes UnknownPDPAccessoryDevice.
        /// </summary>
        private EDevice GetConnectedPDPAccessoryDevices(out EMultiDeviceErrors oEnumCANError)
        {
            SCommunicationError oCommErr;
            ControlBox oCB;
            StructVersionInfo oCBVer = new StructVersionInfo(true);
            EDevice oCurrentDevice = EDevice.None;

            oEnumCANError = EMultiDeviceErrors.NONE;

            int nNumberOfTunedAccessoryDevices = 0;

            UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION, "PDP", "");
            if (oSerial.IsOpen == false)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            ShowAndLogDebugMessage("Testing for Accessory type of pdp...", EDebugLevel.INFORMATION);

            oCommErr = UnknownPDPAccessoryDevice.Search4Slaves(out nNumberOfTunedAccessoryDevices, oSerial, out oEnumCANError);

            // As with the handset probe, anything other than exactly one found slave gives None.
            if (oCommErr.IsError == true || oCommErr.AffectedDataBytesOrElements != 1)
            {
                UpdateCommInfo(ECommInfoUpdate.NO_DEVICE_DETECTED, "PDP", "");
                return EDevice.None;
            }

            oCB = new UnknownPDPAccessoryDevice(oSerial);

            if (oCB.Connect().IsError == false && oCB.IsAlive() == true)
            {
                UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "PDP", "");
                oCommErr = oCB.GetVersion(out oCBVer);
                if (oCommErr.IsError == false)
                {
                    oCurrentDevice = oCB.GetDeviceType(oCB, oCBVer);

                    // As above, InitControlbox receives the raw type, including Unknown, before
                    // the return value is mapped.
                    InitControlbox(oCurrentDevice, oCBVer);

                    if (oCurrentDevice == EDevice.Unknown)
                        return EDevice.UnknownPDPAccessoryDevice;

                    return oCurrentDevice;
                }
                else
                {
                    UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION_FAILED, "PDP", "");
                    return EDevice.None;
                }
            }
            return oCurrentDevice;
        }

        /// <summary>
        /// Probes for the LOGICpower supply. The GetVersion error is not checked, so the name alone
        /// decides the result.
        /// </summary>
        private EDevice GetConnectedPowerSupplyDevice()
        {
            ControlBox oCB;
            StructVersionInfo oCBVer;
            EDevice oCurrentDevice = EDevice.None;

            UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION, "LOGICpower", "");
            if (oSerial.IsOpen == false)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            ShowAndLogDebugMessage("Testing for LOGICpower type of power supply...", EDebugLevel.INFORMATION);
            oCB = new LOGICpower(oSerial);

            if (oCB.Connect().IsError == false && oCB.IsAlive() == true)
            {
                UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "LOGICpower", "");
                oCB.GetVersion(out oCBVer);

                string odev = (oCBVer.DeviceName);
                // Both spellings of the name are accepted. A null name fails both comparisons and
                // gives Unknown.
                if (odev == "LOGICpower" || odev == "LogicPower")
                    oCurrentDevice = EDevice.LOGICpower;
                else
                {
                    UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION_FAILED, "LOGICpower", "");
                    oCurrentDevice = EDevice.Unknown;
                }

                InitControlbox(oCurrentDevice, oCBVer);
            }

            return oCurrentDevice;
        }

        /// <summary>
        /// Probes for a LOGIClink. It returns None immediately when Disable_LL is set or the port
        /// is not a LOGICLINK_WRAPPER, before any progress report.
        /// </summary>
        private EDevice GetConnectedLOGIClinkDevice()
        {
            ControlBox oCB;
            StructVersionInfo oCBVer = new StructVersionInfo(true);
            EDevice oCurrentDevice = EDevice.None;

            if (Disable_LL) return EDevice.None;

            if (oSerial.PortType != EPortType.LOGICLINK_WRAPPER)
                return EDevice.None;

            UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION, "LL", "");
            if (oSerial.IsOpen == false)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            ShowAndLogDebugMessage("Testing for LOGIClink ...", EDebugLevel.INFORMATION);
            oCB = new LOGIClink(oSerial);

            if (oCB.Connect().IsError == false && oCB.IsAlive() == true)
            {
                UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "LL", "");
                oCB.GetVersion(out oCBVer);

                // A null name is turned into an empty string, so it is treated as an unexpected
                // name.
                string odev = oCBVer.DeviceName ?? "";
                if (odev == "LogicLink" || odev == "LOGIClink")
                {
                    oCurrentDevice = EDevice.LOGIClink;
                    // The progress display is cleared only after a successful match. A mismatch
                    // leaves the DEVICE_DETECTION_FAILED report visible instead.
                    UpdateCommInfo(ECommInfoUpdate.CLEAR);
                }
                else
                {
                    UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION_FAILED, "LL", "");
                    oCurrentDevice = EDevice.Unknown;
                }

                // InitControlbox runs for both a match and a mismatch, but only after Connect and
                // IsAlive have succeeded.
                InitControlbox(oCurrentDevice, oCBVer);
            }

            return oCurrentDevice;
        }

        #endregion

    }
}
