/*
 * Detects which control-box or bootloader answers on the open port and creates the matching driver
 * objects for it. The XCP-on-LIN search asks the port for answering LIN slaves and builds one
 * control-box object per answer. It then connects to each one and reads its version to settle on
 * one common device type. Bootloader detection probes bootloader classes one after another until
 * one answers. A successful probe, such as the MISADEX/XModem probe over LIN, creates its driver
 * through InitBootloader, which sets the shared Bootloader property or appends to the shared
 * BootloaderList.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Management;
using System.Reflection;
using System.Runtime.InteropServices;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.LIN.BL;
using GarroVik.Communication.UART.BL;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.FlashTool.DataTypes;
using ControlBoxBase = GarroVik.Communication.Base.CB.ControlBox;

namespace GarroVik.Communication
{
    /// <summary> Das Communication-Objekt bildet den Kernpunkt im LogicBootloader.
    /// Alle Anfragen bzgl. der Hardwaresuche und Erkennung der Steuergeräte, gehen an das Communication-Objekt.
    /// Zentral wird der serielle Port auf Anwesenheit der BabyLIN-USB getestet und in einem String gespeichert.
    /// </summary>
    public partial class Communication : Wrapper.Interfaces.IDeviceDetection
    {
        #region Weitere Control-Box-Suche (XCPonLIN-CBs)
        
        //------------------------------------------------------------------------------------------------------------------------------
        private EDevice GetConnectedXCPonLINDevice([Optional, DefaultParameterValue(false)] bool bFastMode, [Optional, DefaultParameterValue(EMultiDeviceErrors.NONE)] out EMultiDeviceErrors oDeviceDetectionError)
        {
            // Filled by Search4Slaves. Each entry is read below with byte 0 as the LIN node
            // address and bytes 1 to 4 as the unique ID hash, so each entry needs at least five
            // bytes.
            List<byte[]> aCommands = new();
            var iDetectedSlavesCnt = 0;
            var sError = new SCommunicationError();
            var eDeviceProductType = EDevice.None;
            var bProductTypesIdentical = true;
            // Assigned before any early return, so the port-type and closed-port exits hand NONE
            // back to the caller.
            oDeviceDetectionError = EMultiDeviceErrors.NONE;
            
            // supports only Chantal and basic XCPbyLIN Control-Boxes
            if (oSerial.PortType != EPortType.BABYLIN_II_DIRECTMODE_WRAPPER 
                && oSerial.PortType != EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER
                && oSerial.PortType != EPortType.CHANTAL
                && oSerial.PortType != EPortType.USNIFF)
                return EDevice.None;
            
            // set signal which type is checked currently
            UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION, "XCP LIN");
            // test for opened port
            if (!oSerial.IsOpen)
            {
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EDevice.None;
            }

            // Overwrites oDeviceDetectionError, so the failure and zero-slave returns that follow
            // pass the search's own multi-device error on to the caller.
            sError = LIN.Base.UnknownXCPOnLINControlbox.Search4Slaves(out aCommands, oSerial, out oDeviceDetectionError, out bool bMulticastSupported);
            if (sError.IsError)
            {
                UpdateCommInfo(ECommInfoUpdate.NO_DEVICE_DETECTED, "XCP LIN slave");
                return EDevice.None;
            }
            
            // The loop below indexes aCommands up to this count, so the list must hold at least
            // this many entries.
            iDetectedSlavesCnt = sError.AffectedDataBytesOrElements;
            // No slaves means no NO_DEVICE_DETECTED update is sent, and ControlBoxes keeps its
            // previous value because it is only replaced further down.
            if (iDetectedSlavesCnt < 1) { return EDevice.None; }
            
            ShowAndLogDebugMessage("Testing for XCPonLIN type of control-box...",
                Base.DataTypes.Debug.EDebugLevel.INFORMATION);
            
            // get Control-Box object and fill with address range information
            ControlBoxes = new List<ControlBoxBase>();
            // The finally block below runs on the early return inside the loop and on exceptions,
            // so ControlBoxes always ends with at least one entry.
            try
            {
                var aDetectedCBs = new List<ControlBoxBase>();
                // Objects are added in the same order as aCommands, so index iS in the second loop
                // pairs each control-box with its own command entry.
                for (var i = 0; i < iDetectedSlavesCnt; i++)
                {
                    // Create StructVerionInfo
                    GarroVik.Communication.Base.CB.DataTypes.StructVersionInfo SVersionInfo = new(true)
                    {
                        ServiceAddress = [aCommands[i][0]],
                        MultiCastSupport = bMulticastSupported,
                        SendAddress = LIN.Base.UnknownXCPOnLINControlbox.C_PID_XCP_SEND,
                        ReceiveAddress = LIN.Base.UnknownXCPOnLINControlbox.C_PID_XCP_REQUEST,
                        UniqueIDHash = BitConverter.ToUInt32(aCommands[i], 1)
                    };
                    
                    // The multicast PIDs are offset by the node address. For example, node address
                    // 3 gives C_PPP_COMMAND + 3 and C_PPP_RESPONSE + 3. The byte cast keeps only
                    // the low 8 bits, so a sum above 255 wraps in the default unchecked context.
                    if (bMulticastSupported)
                    {
                        SVersionInfo.SendAddressPPPMulticast = [(byte) (LIN.Base.UnknownXCPOnLINControlbox.C_PPP_COMMAND + aCommands[i][0])];
                        SVersionInfo.ReceiveAddressPPPMulticast = [(byte) (LIN.Base.UnknownXCPOnLINControlbox.C_PPP_RESPONSE + aCommands[i][0])];
                    }
                    
                    // Create Control-Box object with Address Range
                    var oControlBox = new LIN.Base.UnknownXCPOnLINControlbox(oSerial)
                    {
                        ControlboxVersionInfo = SVersionInfo
                    };
                    
                    aDetectedCBs.Add(oControlBox);
                }
                
                // Only a group of two or more boxes is handed to the multicast container; a single
                // box gets an empty list. The container is disposed when the block ends, including
                // on the early return for an Unknown first box.
                using (new Base.CB.MulticastCBContainerInternal(aDetectedCBs.Count > 1 ? aDetectedCBs : []))
                {
                    // Initialize every detected control-box
                    var iS = 0;
                    // The explicit foreach cast holds because every element was created as
                    // UnknownXCPOnLINControlbox in the first loop.
                    foreach (LIN.Base.UnknownXCPOnLINControlbox oControlBox in aDetectedCBs)
                    {
                        // Try to connect and detect if its not an old BabyLIN connected to notebook.
                        // Old BabyLIN with wrong baud-rate would react on the LDF-recognition.
                        var SControlBoxInfo = oControlBox.ControlboxVersionInfo;
                        // A failed connect skips version readout and type comparison for this box,
                        // but iS still advances on shared LIN ports, so the next box stays paired
                        // with the next command entry.
                        sError = oControlBox.Connect();
                        if (!sError.IsError)
                        {
                            // iS is passed as text so the progress info shows which slave index is
                            // being read.
                            UpdateCommInfo(ECommInfoUpdate.DEVICE_INFO_READOUT, "XCP LIN", iS.ToString());
                            if (!oControlBox.GetVersion(out SControlBoxInfo).IsError)
                            {
                                // GetDeviceType is given the box itself together with the version
                                // info it just returned.
                                var eProductType = oControlBox.GetDeviceType(oControlBox, SControlBoxInfo);
                                
                                // Runs before the type is checked, so even a box whose type is
                                // Unknown is initialized before the early return below.
                                InitControlbox(eProductType, aCommands[iS], SControlBoxInfo);
                                
                                // Only the first box sets the reference type; later boxes are only
                                // compared against it.
                                if (iS == 0)
                                {
                                    // first scan result
                                    switch (eProductType)
                                    {
                                        // An Unknown first box ends the search at once, so the
                                        // remaining boxes are never connected or read.
                                        case EDevice.Unknown: 
                                            return EDevice.UnknownXCPOnLIN;
                                        default:
                                            eDeviceProductType = eProductType;
                                            break;
                                    }
                                }
                                else
                                {
                                    // following scan-results are compared to search for equal device types
                                    if (eProductType != eDeviceProductType)
                                        bProductTypesIdentical = false;
                                }
                            } // GetVersion
                        }
                        
                        // On a port that is not a shared LIN wrapper, only the first detected box
                        // is processed, whether or not its connect succeeded.
                        if (oSerial is not ISharedPortWrapperLIN)
                            break;

                        iS++;
                    }
                }
            }
            finally
            {
                // try to init at least one (empty) Control-Box object
                if (ControlBoxes == null || ControlBoxes.Count == 0) { ControlBoxes = [new ControlBoxBase()]; }
            }
            
            // not all devices are of the same type
            if (!bProductTypesIdentical)
                return EDevice.UnknownXCPOnLIN;
            
            // The value is the type recorded from the first box. It stays None if that box could
            // not be connected or read.
            return eDeviceProductType;
        }
        
        //------------------------------------------------------------------------------------------------------------------------------
        #endregion
        
        // --------------------------------------------------------------------------
        #region static Methods
        // --------------------------------------------------------------------------

        //------------------------------------------------------------------------------------------------------------------------------
        public static Version Version()
        {
            // Objekt der Version enummeriert die Version des aktuellen Assemblys
            var fviCommunicationAssemblyVersion = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
            return new Version(fviCommunicationAssemblyVersion.FileMajorPart, fviCommunicationAssemblyVersion.FileMinorPart, fviCommunicationAssemblyVersion.FileBuildPart, fviCommunicationAssemblyVersion.FilePrivatePart);
        }
        //------------------------------------------------------------------------------------------------------------------------------

        //------------------------------------------------------------------------------------------------------------------------------
        public EBootloaderClasses GetPortTypeBootloaderClass(bool bIncludeLegacyDevices = false)
        {
            // The result is a flag set, so callers test individual bits. Port types not listed
            // fall into default and report no classes.
            switch (SerialPort.PortType)
            {
                case EPortType.UNKNOWN:
                    return EBootloaderClasses.None;
                case EPortType.SERIALPORT:
                    return EBootloaderClasses.ALL_SERIALPORT_BOOTLOADER;
                case EPortType.USB2LOGICDRIVE:
                    // USB2LOGICDRIVE reports four classes at once by OR-ing their flags.
                    return(EBootloaderClasses.LD__R8C_STM32_FM4_STM8
                         | EBootloaderClasses.LD_CAN__FM3 
                         | EBootloaderClasses.PIC_HSBUS // This is correct! Can only be addressed via HSBUS... will be adressed through its LIN gateway in future)
                         | EBootloaderClasses.LD_HSBUS__STM8 // This is correct! Can only be addressed via HSBUS... will be adressed through its LIN gateway in future)
                         );
                case EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER:
                case EPortType.BABYLIN_II_DIRECTMODE_WRAPPER:
                case EPortType.CHANTAL:
                case EPortType.USNIFF:
                    // LIN adapters report only MISADEX_LIN unless legacy devices are requested. With
                    // legacy devices, the older LIN LD and Cypress classes are added.
                    return (bIncludeLegacyDevices) 
                        ? (EBootloaderClasses.LD_LIN__R8C_STM32_FM4_STM8 
                            | EBootloaderClasses.MISADEX_LIN 
                            | EBootloaderClasses.LD_CYPRESS)
                        : EBootloaderClasses.MISADEX_LIN;
                // A LOGIClink wrapper maps only to the API flasher class.
                case EPortType.LOGICLINK_WRAPPER:
                    return EBootloaderClasses.LOGICLINK_API_FLASHER;
                default:
                    return EBootloaderClasses.None;
            }
        }


        //------------------------------------------------------------------------------------------------------------------------------
        #endregion
        
        // --------------------------------------------------------------------------
        #region private Methods //////////////////////////////////////////////
        // --------------------------------------------------------------------------
        
        //------------------------------------------------------------------------------------------------------------------------------
        private List<IBootloader> InitBootloader(EBootloaderClasses oBootloaderType, Base.BL.DataTypes.StructBootloaderInfo SVersionInfo, EDeviceClassifications oDeviceClassification = EDeviceClassifications.ALL)
        {
            // Forwards with node address 0 and product line UNKNOWN. For MISADEX_LIN that matches
            // no product-line case, so nothing is added to BootloaderList and only a null
            // Bootloader gets filled.
            return InitBootloader(oBootloaderType, SVersionInfo, 0, oDeviceClassification);
        }
        //------------------------------------------------------------------------------------------------------------------------------
        
        //------------------------------------------------------------------------------------------------------------------------------
        private List<IBootloader> InitBootloader(EBootloaderClasses oBootloaderType, Base.BL.DataTypes.StructBootloaderInfo SVersionInfo, byte bNodeAddress, EDeviceClassifications oDeviceClassification = EDeviceClassifications.ALL, EProductLine oProductLine = EProductLine.UNKNOWN)
        {
            // Every branch except MISADEX_LIN replaces Bootloader, and only MISADEX_LIN adds to
            // BootloaderList. Callers that read the returned list therefore see entries only from
            // MISADEX_LIN detections.
            switch (oBootloaderType)
            {
                case EBootloaderClasses.LD__R8C_STM32_FM4_STM8:
                    ShowAndLogDebugMessage("R8C/STM32/FM4/STM8 LD bootloader used.", Base.DataTypes.Debug.EDebugLevel.INFORMATION);
                    // Assigning Bootloader replaces whatever object a previous detection left
                    // there.
                    Bootloader = new LDBootloader(SerialPort)
                    {
                        BootloaderVersionInfo = SVersionInfo,
                    };
                    break;
                case EBootloaderClasses.LD_CAN__FM3:
                    ShowAndLogDebugMessage("CAN FM3 LD bootloader used.", Base.DataTypes.Debug.EDebugLevel.INFORMATION);
                    // Among these branches, the CAN FM3 bootloader is the only one that receives
                    // the node address.
                    Bootloader = new CAN.BL.LDCANBootloader(SerialPort, bNodeAddress)
                    {
                        BootloaderVersionInfo = SVersionInfo
                    };
                    break;
                case EBootloaderClasses.PIC_HSBUS:
                    ShowAndLogDebugMessage("PIC HSBUS bootloader used.", Base.DataTypes.Debug.EDebugLevel.INFORMATION);
                    Bootloader = new CAN.BL.PICOnCANBootloaderHSBUS(SerialPort)
                    {
                        BootloaderVersionInfo = SVersionInfo
                    };
                    break;
                case EBootloaderClasses.LD_HSBUS__STM8:
                    ShowAndLogDebugMessage("PS bootloader STM8 used.", Base.DataTypes.Debug.EDebugLevel.INFORMATION);
                    Bootloader = new CAN.BL.LDOnCANBootloaderPS(SerialPort)
                    {
                        BootloaderVersionInfo = SVersionInfo
                    };
                    break;
                // Unlike its neighbours, the PIC branch logs no debug message.
                case EBootloaderClasses.PIC:
                    Bootloader = new PICBootloader(SerialPort)
                    {
                        BootloaderVersionInfo = SVersionInfo,
                    };
                    break;
                case EBootloaderClasses.LOGICLINK_API_FLASHER:
                    ShowAndLogDebugMessage("LOGIClink API bootloader emulation used.", Base.DataTypes.Debug.EDebugLevel.INFORMATION);
                    // With Disable_LL set, a plain UnknownBootloader takes the place of the
                    // LOGIClink object while keeping the same version info.
                    if (Disable_LL)
                        Bootloader = new UnknownBootloader(SerialPort)
                        {
                            BootloaderVersionInfo = SVersionInfo
                        };
                    else
                        Bootloader = new Accessory.LOGIClink(SerialPort)
                        {
                            BootloaderVersionInfo = SVersionInfo,
                        };
                    break;
                case EBootloaderClasses.LD_LIN__R8C_STM32_FM4_STM8:
                    ShowAndLogDebugMessage("LIN (R8C/STM32/FM4/STM8) LD bootloader used.", Base.DataTypes.Debug.EDebugLevel.INFORMATION);
                    Bootloader = new LDBootloaderOnLIN(SerialPort)
                    {
                        BootloaderVersionInfo = SVersionInfo,
                    };
                    break;
                case EBootloaderClasses.MISADEX_LIN:
                    ShowAndLogDebugMessage("MISADEX/XMODEM bootloader used.", Base.DataTypes.Debug.EDebugLevel.INFORMATION);
                    // Stay empty when multicast is not supported, so the bootloader objects get
                    // empty PID arrays instead of null.
                    byte[] sendAddressPPP = [];
                    byte[] receiveAddressPPP = [];
                    if (SVersionInfo.MultiCastSupport)
                    {
                        // Uses the same offset rule as the control-box search. For example, node
                        // address 5 gives C_PPP_COMMAND + 5, truncated to a byte.
                        sendAddressPPP = [(byte) (LIN.Base.UnknownXCPOnLINControlbox.C_PPP_COMMAND + bNodeAddress)];
                        receiveAddressPPP = [(byte) (LIN.Base.UnknownXCPOnLINControlbox.C_PPP_RESPONSE + bNodeAddress)];
                    }
                    
                    // The product line picks the bootloader class and the classification flag that
                    // must be set. A line not listed here, such as UNKNOWN, adds nothing.
                    switch (oProductLine)
                    {
                        case EProductLine.OFFICE:
                            // The cast to ISharedPortWrapperLIN throws InvalidCastException if
                            // SerialPort does not implement it. When called from the MISADEX
                            // probe, that exception is caught there and the probe returns None.
                            if (oDeviceClassification.HasFlag(EDeviceClassifications.CONTROLBOX))
                                BootloaderList.Add(new MISADEXBootloaderXModemDMS((ISharedPortWrapperLIN) SerialPort, bNodeAddress)
                                {
                                    BootloaderVersionInfo = SVersionInfo,
                                    SendAddressPPPMulticast = sendAddressPPP,
                                    ReceiveAddressPPPMulticast = receiveAddressPPP
                                });
                            break;
                        // HANDSET and COMMON create the same HS class; they differ only in the
                        // classification flag they require.
                        case EProductLine.HANDSET:
                            if (oDeviceClassification.HasFlag(EDeviceClassifications.HANDSET))
                                BootloaderList.Add(new MISADEXBootloaderXModemHS((ISharedPortWrapperLIN) SerialPort, bNodeAddress)
                                {
                                    BootloaderVersionInfo = SVersionInfo,
                                    SendAddressPPPMulticast = sendAddressPPP,
                                    ReceiveAddressPPPMulticast = receiveAddressPPP
                                });
                            break;
                        case EProductLine.COMMON:
                            if (oDeviceClassification.HasFlag(EDeviceClassifications.ACCESSORY))
                                BootloaderList.Add(new MISADEXBootloaderXModemHS((ISharedPortWrapperLIN) SerialPort, bNodeAddress)
                                {
                                    BootloaderVersionInfo = SVersionInfo,
                                    SendAddressPPPMulticast = sendAddressPPP,
                                    ReceiveAddressPPPMulticast = receiveAddressPPP
                                });
                            break;
                    }
                    
                    // An existing Bootloader is kept, and only a null one is filled. This branch
                    // therefore never leaves Bootloader null and never overwrites an earlier
                    // detection.
                    if (Bootloader == null)
                        Bootloader = new Base.BL.UnknownBootloader(SerialPort);
                    break;
                case EBootloaderClasses.MISADEX_UART:
                    ShowAndLogDebugMessage("MISADEX on UART used.", Base.DataTypes.Debug.EDebugLevel.INFORMATION);
                    // The UART MISADEX bootloader is always created with node address 0, whatever
                    // bNodeAddress holds.
                    Bootloader = new UnknownMISADEXBootloaderOnUART(SerialPort, 0)
                    {
                        BootloaderVersionInfo = SVersionInfo,
                    };
                    break;

                case EBootloaderClasses.LD_CYPRESS:
                    ShowAndLogDebugMessage("LD Cypress Bootloader used.", Base.DataTypes.Debug.EDebugLevel.INFORMATION);
                    // The wrapper type alone decides between the LIN and UART Cypress drivers.
                    if(SerialPort is ISharedPortWrapperLIN)
                        Bootloader = new CypressBootloaderOnLIN(SerialPort)
                        {
                            BootloaderVersionInfo = SVersionInfo,
                        };
                    else
                        Bootloader = new CypressBootloaderOnUART(SerialPort)
                        {
                            BootloaderVersionInfo = SVersionInfo,
                        };
                    break;

                case EBootloaderClasses.FASTLIN_BOOTROM:
                    ShowAndLogDebugMessage("FastLIN BootRom used.", Base.DataTypes.Debug.EDebugLevel.INFORMATION);
                    Bootloader = new FastLINBootROMBootloader(SerialPort)
                    {
                        BootloaderVersionInfo = SVersionInfo,
                    };
                    break;

                case EBootloaderClasses.Unknown:
                    ShowAndLogDebugMessage("Unknown bootloader used. (UNKNOWN)", Base.DataTypes.Debug.EDebugLevel.WARNING);
                    Bootloader = new UnknownBootloader(SerialPort)
                    {
                        BootloaderVersionInfo = SVersionInfo,
                    };
                    break;
                case EBootloaderClasses.None:
                    ShowAndLogDebugMessage("Unknown bootloader used. (NONE)", Base.DataTypes.Debug.EDebugLevel.WARNING);
                    Bootloader = new UnknownBootloader(SerialPort)
                    {
                        BootloaderVersionInfo = SVersionInfo,
                    };
                    break;
                // Any class not listed above still gets an UnknownBootloader. Its enum name is
                // logged so it can be told apart from the Unknown and None cases.
                default:
                    ShowAndLogDebugMessage("Unknown bootloader used. (" + oBootloaderType.ToString() + ")", Base.DataTypes.Debug.EDebugLevel.WARNING);
                    Bootloader = new UnknownBootloader(SerialPort)
                    {
                        BootloaderVersionInfo = SVersionInfo,
                    };
                    break;
            }
            
            // This is the shared list, not a new one. It grows with each MISADEX_LIN detection.
            return BootloaderList;
        }

        /// <summary>
        /// This probes a single LIN node address for an MISADEX/XModem bootloader and creates its
        /// bootloader object on success. bBusCollisionDetected is always false here.
        /// </summary>
        private EBootloaderClasses Detection_MISADEX_LIN_Bootloader(byte bNodeAddress, [Optional, DefaultParameterValue(EDeviceClassifications.ALL)] EDeviceClassifications oDeviceClassification, [Optional, DefaultParameterValue(false)] out bool bBusCollisionDetected)
        {
            // Stays None when the product line's classification flag is not set or the product
            // line is not recognised.
            var eBootloaderProtocol = EBootloaderClasses.None;
            var bootloaderSpecificVersionInfo = new Base.BL.DataTypes.StructBootloaderInfo(true);
            var eDataInfo = EProductLine.UNKNOWN;
            // Assigned first because every return path, including the catch, must leave the out
            // parameter set.
            bBusCollisionDetected = false;

            // test for opened port
            if (!oSerial.IsOpen)
            {
                // The closed port is reported through UpdateCommInfo before giving up.
                UpdateCommInfo(ECommInfoUpdate.PORT_CLOSED);
                return EBootloaderClasses.None;
            }

            // function only available for LIN-type wrappers
            if (oSerial is not ISharedPortWrapperLIN LINPortWrapper)
                return EBootloaderClasses.None;

            // Limit to specific node address
            var oMISADEXBootloader = new UnknownMISADEXBootloaderOnLIN(LINPortWrapper, bNodeAddress);

            // Every exception in the probe, including failed casts inside InitBootloader, ends as
            // None, so a fault looks the same as an absent bootloader.
            try
            {
                //..............................................................................
                // Read bootloader-version-info
                //..............................................................................

                LINPortWrapper.EnterServiceMode();

                // port open and connection active
                if (oMISADEXBootloader.Connect().IsError || !oMISADEXBootloader.IsAlive())
                    return EBootloaderClasses.None;

                // Serves only as a gate: if the product line cannot be read, the probe stops. On a
                // successful version read, its out value is overwritten below.
                if (UnknownMISADEXBootloaderOnLIN.GetProductLine(LINPortWrapper, bNodeAddress, out eDataInfo).IsError)
                    return EBootloaderClasses.None;
                // Here GetVersion reports success as a bool, not as a communication-error struct.
                if (oMISADEXBootloader.GetVersion(out bootloaderSpecificVersionInfo))
                {
                    // The version info is stored on the probe object before the type is queried,
                    // so GetDeviceType can work from it.
                    oMISADEXBootloader.BootloaderVersionInfo = bootloaderSpecificVersionInfo;
                    // Assumes the specific info is an SXModemBootloaderInfo. Any other type throws
                    // InvalidCastException, which the catch below turns into None.
                    eDataInfo = ((UnknownMISADEXBootloader.SXModemBootloaderInfo)bootloaderSpecificVersionInfo.SpecificBootloaderInfo).ProductLine;
                    // The product line must match a requested classification. For example, an
                    // OFFICE device probed with only HANDSET set gives None, and no bootloader
                    // object is created.
                    switch (eDataInfo)
                    {
                        case EProductLine.OFFICE:
                            if (oDeviceClassification.HasFlag(EDeviceClassifications.CONTROLBOX))
                                eBootloaderProtocol = oMISADEXBootloader.GetDeviceType();
                            else
                                eBootloaderProtocol = EBootloaderClasses.None;
                            break;
                        case EProductLine.HANDSET:
                            if (oDeviceClassification.HasFlag(EDeviceClassifications.HANDSET))
                                eBootloaderProtocol = oMISADEXBootloader.GetDeviceType();
                            else
                                eBootloaderProtocol = EBootloaderClasses.None;
                            break;
                        case EProductLine.COMMON:
                            if (oDeviceClassification.HasFlag(EDeviceClassifications.ACCESSORY))
                                eBootloaderProtocol = oMISADEXBootloader.GetDeviceType();
                            else
                                eBootloaderProtocol = EBootloaderClasses.None;
                            break;
                        default:
                            eBootloaderProtocol = EBootloaderClasses.None;
                            break;
                    }

                    // InitBootloader is called with a fresh GetDeviceType result and ignores its
                    // returned list. The lasting effect is on the shared Bootloader and
                    // BootloaderList.
                    if (eBootloaderProtocol != EBootloaderClasses.None)
                        InitBootloader(oMISADEXBootloader.GetDeviceType(), bootloaderSpecificVersionInfo, bNodeAddress,
                            oDeviceClassification, eDataInfo);

                    // The class found is returned even though the driver object lives in the
                    // shared state, not in the return value.
                    return eBootloaderProtocol;
                }
                else
                {
                    // not a StateMachine answer, maybe another UNKNOWN old BabyLIN connected to computer
                    return EBootloaderClasses.Unknown;
                }
            }
            catch (Exception)
            {
                // Exceptions are discarded without logging.
                return EBootloaderClasses.None;
            }
        }
                
        //------------------------------------------------------------------------------------------------------------------------------
        #endregion ///////////////////////////////////////////////////////////////////////
        #region Commands available to Client Applications (Public methods)

        //------------------------------------------------------------------------------------------------------------------------------
        public EBootloaderClasses GetConnectedBootloader(EDeviceClassifications oDeviceClassification = EDeviceClassifications.ALL)
        {
            // A plain scan: full range off, collision flag discarded.
            return GetConnectedBootloader(false, out _, oDeviceClassification);
        }
        //------------------------------------------------------------------------------------------------------------------------------

        //------------------------------------------------------------------------------------------------------------------------------
        public EBootloaderClasses GetConnectedBootloader(bool bFullRangeScan, EDeviceClassifications oDeviceClassification = EDeviceClassifications.ALL)
        {
            // Same as the plain scan but lets the caller choose full-range scanning.
            return GetConnectedBootloader(bFullRangeScan, out _, oDeviceClassification);
        }

        /// <summary>
        /// The classes are probed in a fixed order and the first hit wins, so putting a class
        /// earlier changes which device is reported on shared ports. Only the CAN FM3 probe honours
        /// bFullRangeScan, and only the MISADEX_LIN probe receives the classification and the collision
        /// flag.
        /// </summary>
        public EBootloaderClasses GetConnectedBootloader(bool bFullRangeScan, out bool bBusCollisionDetected, EDeviceClassifications oDeviceClassification = EDeviceClassifications.ALL)
        {
            // Reused for each probe; only the first non-None result leaves the method.
            var eDeviceType = EBootloaderClasses.None;
            // Stays false unless the MISADEX_LIN probe writes it.
            bBusCollisionDetected = false;

            // Unlike the single-address probe, a closed port returns None without an
            // UpdateCommInfo message.
            if (!oSerial.IsOpen)
            {
                return EBootloaderClasses.None;
            }

            #region LD_Bootloader R8C based

            // These calls bind to the overload taking a class and a bool, so the classification
            // stays at its default ALL for every probe except MISADEX_LIN.
            eDeviceType = GetConnectedBootloader(EBootloaderClasses.LD__R8C_STM32_FM4_STM8, false);
            if (eDeviceType != EBootloaderClasses.None)
                return eDeviceType;

            #endregion

            #region LD_Bootloader CAN FM3

            // The full-range flag is forwarded only here.
            eDeviceType = GetConnectedBootloader(EBootloaderClasses.LD_CAN__FM3, bFullRangeScan);
            if (eDeviceType != EBootloaderClasses.None)
                return eDeviceType;

            #endregion

            #region LD_Bootloader PIC HSBUS

            eDeviceType = GetConnectedBootloader(EBootloaderClasses.PIC_HSBUS, false);
            if (eDeviceType != EBootloaderClasses.None)
                return eDeviceType;

            #endregion

            #region LD_Bootloader PS

            eDeviceType = GetConnectedBootloader(EBootloaderClasses.LD_HSBUS__STM8, false);
            if (eDeviceType != EBootloaderClasses.None)
                return eDeviceType;

            #endregion

            #region LD_Bootloader PIC

            eDeviceType = GetConnectedBootloader(EBootloaderClasses.PIC, false);
            if (eDeviceType != EBootloaderClasses.None)
                return eDeviceType;

            #endregion

            #region LIN-based

            // The LIN LD probe runs before MISADEX_LIN, so a device answering both is reported as
            // LIN LD.
            eDeviceType = GetConnectedBootloader(EBootloaderClasses.LD_LIN__R8C_STM32_FM4_STM8, false);
            if (eDeviceType != EBootloaderClasses.None)
                return eDeviceType;

            // Overwrites the collision flag. If this probe returns None, the flag keeps the value
            // it wrote through the UART probe and the final None.
            eDeviceType = GetConnectedBootloader(EBootloaderClasses.MISADEX_LIN, false, out bBusCollisionDetected, oDeviceClassification);
            if (eDeviceType != EBootloaderClasses.None)
                return eDeviceType;

            #endregion

            #region MISADEX on UART

            // UART MISADEX is probed last, after all LIN probes have missed.
            eDeviceType = GetConnectedBootloader(EBootloaderClasses.MISADEX_UART, false);
            if (eDeviceType != EBootloaderClasses.None)
                return eDeviceType;

            #endregion

            // Reached only when every probe in the chain returned None.
            return EBootloaderClasses.None; // no supported Devices found...
        }

        //------------------------------------------------------------------------------------------------------------------------------
        /// <summary>
        /// Sucht nach einem angeschlossenen LIN- oder UART-Devices. Das Bootloader-Protokoll kann dabei ausgewählt werden.
        /// </summary>
        /// <param name="oBootloaderClass">Gibt das LIN-/UART-Protokoll an, welches überprüft werden soll. Default = all</param>
        // --------------------------------------------------------------------------
        public EBootloaderClasses GetConnectedBootloader(EBootloaderClasses oBootloaderClass, EDeviceClassifications oDeviceClassification = EDeviceClassifications.ALL)
        {
            // Forwards with full-range scanning off and discards the collision flag.
            return GetConnectedBootloader(oBootloaderClass, false, out _, oDeviceClassification);
        }


        public EBootloaderClasses GetConnectedBootloader(EBootloaderClasses oBootloaderClass, bool bFullAddressRangeScan, EDeviceClassifications oDeviceClassification = EDeviceClassifications.ALL)
        {
            // Lets the caller enable full-range scanning for one class while still discarding the
            // collision flag.
            return GetConnectedBootloader(oBootloaderClass, bFullAddressRangeScan, out _, oDeviceClassification);
        }
        
        //------------------------------------------------------------------------------------------------------------------------------

        #endregion ///////////////////////////////////////////////////////////////////////
    }
    
}
