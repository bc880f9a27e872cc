/*
 * Flashes firmware onto one device reached over a serial port and returns an ECommunicationError
 * that describes the outcome. FlashFirmware reads the image's application info header to choose
 * one of two paths: a plain path, where the device's ControlBox is switched into its bootloader,
 * or a tunneling path, where an XCP box is asked to bridge. It then finds which bootloader class
 * answers and, when bCheckHexFileControlboxIdentifier is set, checks that class against the image.
 * A matching concrete flasher goes to the inherited FlashFirmwareThreading. Each phase runs only
 * while result is still OK, so the first failing phase decides the returned code.
 */
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.CAN.BL;
using GarroVik.FlashTool.DataTypes;
using GarroVik.FlashTool.Flasher;
using GarroVik.Communication.FlashTool.Interfaces;
using GarroVik.Communication.UART.Accessory;
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;

namespace GarroVik.FlashTool.PortTypeFlasher
{
    // Summary:
    //     Flashing COM Products
    [EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    internal class FlasherCOM : SubFlasher
    {
        /// <summary>
        /// Tag passed as the source name of every message logged from this class; being static, it
        /// is shared by all FlasherCOM instances.
        /// </summary>
        private static string C_DEBUG_NAME = "SUB_FLASHER_COM";

        /// <summary>
        /// Instance shortcut for plain text messages. The compiler fills filePath, memberName and
        /// callingLineNum at the call site, and this method passes them on explicitly, so the log
        /// shows the original caller's location rather than this wrapper's.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The port argument is always null from this overload; e is forwarded in the exception
            // slot.
            ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
        }
        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the already built string in a Lazy so that both string overloads reach the
            // same sink.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Final sink: the debug name and the thread ID are also wrapped in Lazy, so
            // GetThreadID runs only if the central Communication.ShowAndLogDebugMessage reads that
            // value.
            GarroVik.Communication.Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => GarroVik.Communication.Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Logs a label followed by a hex dump. BitConverter.ToString writes each byte as two
        /// uppercase hex digits joined by hyphens, so {0x0A, 0xFF} gives "label : 0A-FF", while a
        /// null or zero-length array gives "label : null|empty". The concatenation sits inside the
        /// Lazy factory, so the dump is built only when the value is read.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + ((data != null) && (data.Length != 0) ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, null, null, filePath, memberName, callingLineNum);
        }        

        /// <summary>
        /// Runs one flashing pass for a device in the serial-port device classes. Exceptions from
        /// bootloader setup and flashing are caught below and become FLASHING_GENERAL_ERROR. Calls
        /// made before that try block, such as detection, Connect and EnterBootloader, are not
        /// inside it, so exceptions from them reach the caller.
        /// </summary>
        internal override ECommunicationError FlashFirmware(EDeviceClasses oLimitToDeviceClass)
        {
            // Holds the detailed status of the last ControlBox call. Only its IsError flag is
            // read, and it is turned into result where a failure must stop the run.
            SCommunicationError sScEr = new SCommunicationError(ECommunicationError.OK);
            // Overall outcome. Every later phase checks that it is still OK before running, so it
            // carries the first failure through to the return.
            ECommunicationError result = ECommunicationError.OK;

            // oInitTimestamp is reset after each phase, so each logged timing covers only that
            // phase; oLoopTimestamp is reset once per pass. Example: if init takes 40 ms and
            // entering the bootloader takes 300 ms, those two logs show 40 and 300. The first loop
            // timing shows at least 340 plus the later phases, because oLoopTimestamp was taken at
            // method start.
            DateTime oInitTimestamp = DateTime.Now;
            DateTime oLoopTimestamp = DateTime.Now;

            // Stays None if detection finds nothing; None later selects the ControlBox from the
            // image's product types instead of from the device.
            EDevice connectedDevice = EDevice.None;
            // Set either by detection or directly to TUNNELING; it selects both the compatibility
            // check and the concrete flasher.
            EBootloaderClasses connectedBootloader = EBootloaderClasses.None;

            // Tunneling is chosen only when the image has an application info header that lists
            // SIMPLICITYFRAMECONTROL_BLE_MODULE or BOOTLOADER_NRF51. In that mode the box is not
            // switched into its bootloader; an adapter bridge is enabled instead.
            bool bFlashForXcpTunneling = false;
            if (oFlashImageParser.AppInfoHeader != null)
            {
                bFlashForXcpTunneling =
                    oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.SIMPLICITYFRAMECONTROL_BLE_MODULE)
                    || oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.BOOTLOADER_NRF51);
            }
            if (oFlashImageParser.AppInfoHeader == null)
            {
                bFlashForXcpTunneling = false;
            }
            if (bFlashForXcpTunneling)
            {
                // Tunneling forces the compatibility checks on. The field is only set here, never
                // cleared in this method, so it stays true for later calls on the same instance.
                ShowAndLogDebugMessage("Hex file for BLE module", EDebugLevel.INFORMATION);
                bCheckHexFileControlboxIdentifier = true;
            }
            // The flags intersection keeps only the requested classes that are serial-port device
            // classes. If nothing is left, for example when the caller passes None or only other
            // classes, the whole serial-port set is searched instead.
            oLimitToDeviceClass &= EDeviceClasses.ALL_COMMON_SERIALPORT_DEVICES_INCL_TESTDEVICES;
            if (oLimitToDeviceClass == EDeviceClasses.None)
            {
                oLimitToDeviceClass = EDeviceClasses.ALL_COMMON_SERIALPORT_DEVICES_INCL_TESTDEVICES;
            }


            // Detection is limited to the masked classes; its result drives both the compatibility
            // switch below and the way the ControlBox is chosen.
            connectedDevice = oComm.GetConnectedDevice(oLimitToDeviceClass, false, out bool countNotMatching);


            // With checks on, every device named in the switch below (LogicS, LogicB, LogicK,
            // FLEX, the UnknownLogic variants and UnknownCBXX) is rejected before anything is
            // sent. Only None, UnknownXCP, UnknownTestDevice, UnknownHandsetDevice and unlisted
            // values pass. A rejection leaves result not OK, so the loop never runs and
            // HEXFILE_INCOMPATIBLE_ERROR is returned.
            if (bCheckHexFileControlboxIdentifier)
            {
                //INFO: check if device type available && if it really matches the target device !

                switch (connectedDevice)
                {
                    // single devices
                    case EDevice.LogicS:
                    case EDevice.LogicB:
                    case EDevice.LogicK:
                        result = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                        break;

                    // the rest of the Devices are not fine ...            
                    case EDevice.FLEX:
                        result = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                        break;
                    case EDevice.UnknownLogicS:
                    case EDevice.UnknownLogicB:
                    case EDevice.UnknownLogicK:
                    case EDevice.UnknownLogicX:
                        result = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                        break;

                    case EDevice.UnknownCBXX:
                        result = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                        break;
                    //TestDevices and HandsetDevices should not appear here - exception GetConnectedDevice
                    case EDevice.UnknownXCP:
                    case EDevice.UnknownTestDevice:
                    case EDevice.UnknownHandsetDevice:
                    default:
                        break;
                }
            }

            // Logs the time spent on header evaluation and detection, then restarts the phase
            // clock.
            ShowAndLogDebugMessage("Init Timing [ms]: " + Math.Round(DateTime.Now.Subtract(oInitTimestamp).TotalMilliseconds).ToString(), EDebugLevel.INFORMATION);
            oInitTimestamp = DateTime.Now;
            GarroVik.Communication.Communication.GUIUpdate();

            int iCounter = 0;
            // totalCountOfDevices is set to 1 here and not changed afterwards, so the loop body
            // runs at most once, and iCounter serves as index 0 into oComm.ControlBoxes.
            int totalCountOfDevices = 1; // if something goes wrong

            // FlashLoop ! - has wall situations !
            totalCountOfDevices = 1;
            // The loop ends once iCounter reaches totalCountOfDevices; a failure inside a pass
            // also ends it, because result is rechecked here.
            while (result == ECommunicationError.OK & (iCounter < totalCountOfDevices))
            {

                //1 Init
                //################################Procedure

                ControlBox oCB = null;
                IBootloader oBL = null;
                // Reports a one-based position and the total, so the single pass reports 1 of 1.
                invokeDeviceCountUpdate(iCounter + 1, totalCountOfDevices);

                // Set when the first Connect on the plain path fails. It then suppresses both the
                // EnterBootloader retry and its error, so the run continues to bootloader
                // detection even though the box did not answer.
                bool hstouchXcpLuftbad = false;

                //1 Init

                //init serial port
                if (oComm == null)
                {
                    // A missing communication object ends the pass with
                    // DEVICE_COMMUNICATION_ERROR.
                    result = ECommunicationError.DEVICE_COMMUNICATION_ERROR;
                }



                // Everything in the pass is gated on result, so the error above skips box
                // selection, bootloader entry and flashing.
                if (result == ECommunicationError.OK)
                {

                    //Init Controlbox
                    oCB = null;
                    oBL = null;
                    // Both sides of the non-short-circuit | are evaluated. When oComm has no
                    // ControlBox or detection found no device, the box type comes from the image's
                    // product types; otherwise it comes from the detected device. Each ?. call on
                    // a null header yields null, and null == true is false, so an image with no
                    // header falls through every test to UnknownXCPOnUARTControlbox.
                    if ((oComm.ControlBox == null) | (connectedDevice == EDevice.None))
                    {
                        // init Controlbox                
                        if (oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.HSTOUCH) == true)
                        {
                            // Among HSTOUCH images, only the COMPACT_ECO variant gets HSTOUCH2.
                            // STANDARD and any other variant get the same HSTOUCH box with false
                            // as its second argument.
                            if (oFlashImageParser.AppInfoHeader?.isProductVariantSupported(EProductType.HSTOUCH, EInternalProductVariant.COMPACT_ECO) == true)
                            {
                                oCB = new HSTOUCH2(oComm.SerialPort);
                            }
                            else if (oFlashImageParser.AppInfoHeader?.isProductVariantSupported(EProductType.HSTOUCH, EInternalProductVariant.STANDARD) == true)
                            {
                                oCB = new HSTOUCH(oComm.SerialPort, false);
                            }
                            else
                            {
                                oCB = new HSTOUCH(oComm.SerialPort, false);
                            }
                        }
                        else if (oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.HSC_OV_MDF_4M2) == true)
                        {
                            // Checked only when HSTOUCH is not listed. The chain stops at the
                            // first product type the header supports, so an image listing both
                            // HSTOUCH and HSC_OV_MDF_4M2 gets an HSTOUCH box.
                            oCB = new HSCOV(oComm.SerialPort);
                        }
                        else if (oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.HSC_LAZ_P010) == true)
                        {
                            oCB = new HSCLAZ(oComm.SerialPort);
                        }
                        else if (oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.DMUI_TOUCH_COMFORT) == true)
                        {
                            // DMUI_TOUCH_COMFORT images use HSTOUCH2, the same box as the
                            // COMPACT_ECO HSTOUCH variant.
                            oCB = new HSTOUCH2(oComm.SerialPort);
                        }
                        else if (oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.HS_TOUCH_FX_GD32_UART) == true)
                        {
                            oCB = new HSTouchGD32_UART(oComm.SerialPort);
                        }
                        else if (oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.PADDLE_GD32_UART) == true)
                        {
                            oCB = new PaddleGD32_UART(oComm.SerialPort);
                        }
                        else if (oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.CBI_HSUF_GD32) == true)
                        {
                            oCB = new HSUFGD32_UART(oComm.SerialPort);
                        }
                        else
                        {
                            oCB = new UnknownXCPOnUARTControlbox(oComm.SerialPort);
                        }
                    }
                    else
                    {

                        // With a device detected and a ControlBox present, LogicS and LogicB get a
                        // new box on the same serial port, chosen by bootloader type. Every other
                        // device reuses a box that oComm already holds.
                        switch (connectedDevice)
                        {
                            case EDevice.LogicS:
                            case EDevice.LogicB: // fall through
                                {
                                    // This switch runs outside the try block further down, so an
                                    // exception from reading
                                    // oComm.Bootloader.BootloaderVersionInfo propagates to the
                                    // caller of FlashFirmware.
                                    switch (oComm.Bootloader.BootloaderVersionInfo.BootloaderType)
                                    {
                                        case EBootloader.PIC:
                                            oCB = new HSTOUCH(oComm.SerialPort, false);
                                            break;
                                        case EBootloader.STM8:
                                            oCB = new HSCLAZ(oComm.SerialPort);
                                            break;
                                        // STM32, R8C, FM4 and RL78 bootloaders all get the generic
                                        // XCP-on-UART box, split over two cases with the same
                                        // body.
                                        case EBootloader.STM32:
                                        case EBootloader.R8C:
                                        case EBootloader.FM4:
                                            oCB = new UnknownXCPOnUARTControlbox(oComm.SerialPort);
                                            break;
                                        case EBootloader.RL78:
                                            oCB = new UnknownXCPOnUARTControlbox(oComm.SerialPort);
                                            break;

                                        case EBootloader.Cypress:
                                            oCB = new HSTOUCH2(oComm.SerialPort);
                                            break;
                                        case EBootloader.MISADEX:
                                            // For an MISADEX bootloader whose image names none of
                                            // these GD32 products, the generic XCP-on-UART box is
                                            // used.
                                            if (oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.HS_TOUCH_FX_GD32_UART) == true)
                                            {
                                                oCB = new HSTouchGD32_UART(oComm.SerialPort);
                                            }
                                            else if (oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.PADDLE_GD32_UART) == true)
                                            {
                                                oCB = new PaddleGD32_UART(oComm.SerialPort);
                                            }
                                            else if (oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.CBI_HSUF_GD32) == true)
                                            {
                                                oCB = new HSUFGD32_UART(oComm.SerialPort);
                                            }
                                            else
                                            {
                                                oCB = new UnknownXCPOnUARTControlbox(oComm.SerialPort);
                                            }
                                            break;
                                        default:
                                            // Without an application info header, this default
                                            // branch uses the generic XCP-on-UART box.
                                            if (oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.HSTOUCH) == true)
                                            {
                                                // HSTOUCH is tested before HSC_LAZ_P010, so an image
                                                // listing both gets the HSTOUCH box.
                                                oCB = new HSTOUCH(oComm.SerialPort, false);
                                            }
                                            else if (oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.HSC_LAZ_P010) == true)
                                            {
                                                oCB = new HSCLAZ(oComm.SerialPort);
                                            }
                                            else
                                            {
                                                oCB = new UnknownXCPOnUARTControlbox(oComm.SerialPort);
                                            }
                                            break;
                                    }
                                    break;
                                }
                            case EDevice.LogicK:
                            case EDevice.FLEX:
                            default:
                                // iCounter is 0 on the single pass. The reused box has its serial
                                // interface initialised again before use; the branches that create
                                // a new box do not make this call.
                                oCB = oComm.ControlBoxes[iCounter];
                                oCB.InitSerialInterface();
                                break;
                        }
                    }


                    if (result == ECommunicationError.OK)
                    {
                        // Tunneling path: the box stays in its application and is asked to bridge.
                        // A failed Connect leaves result at OK, and a box that is not a
                        // ControlBoxXCP skips the bridge request. Only a failed bridge enable ends
                        // the pass, reported as BOOTLOADER_ENTERBL_ERROR.
                        if (bFlashForXcpTunneling)
                        {
                            sScEr = oCB.Connect();
                            if (!sScEr.IsError)
                            {
                                if (oCB is ControlBoxXCP oCBXCP)
                                {
                                    sScEr = oCBXCP.ManageAdapterInterface(ControlBoxXCP.ECMD_USER_SUB_COMMAND_MANAGE_ADAPTER_INTERFACE_OPERATION_MODE.MANAGE_ADAPTER_INTERFACE_BRIDGE, ControlBoxXCP.ECMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS.MANAGE_ADAPTER_INTERFACE_BRIDGE_ENABLE);
                                    // The message is logged before the outcome is checked, so it
                                    // appears even when enabling fails.
                                    ShowAndLogDebugMessage("Adapter Flashing -> Enable Tunneling", EDebugLevel.INFORMATION);
                                    if (sScEr.IsError)
                                    {
                                        result = ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
                                    }
                                }
                            }
                        }
                        else
                        {
                            // Plain path: connect, then switch the box into its bootloader. A
                            // failed Connect only sets hstouchXcpLuftbad and is not itself an
                            // error.
                            sScEr = oCB.Connect();
                            if (sScEr.IsError)
                            {
                                hstouchXcpLuftbad = true;
                            }

                            invokeInfoUpdate("Enter Bootloader...");
                            invokePercentageUpdate(0);
                            ShowAndLogDebugMessage("Now entering Bootloader -> Destroys FW", EDebugLevel.VERBOSE);
                            //4 Enter Bootloader Mode  -- has wall situations !
                            sScEr = oCB.EnterBootloader();
                            // Retries once after 100 ms, but only if Connect succeeded. Example:
                            // Connect succeeds, the first EnterBootloader fails and the second
                            // succeeds, so result stays OK; if both fail, result becomes
                            // BOOTLOADER_ENTERBL_ERROR. If Connect failed, there is a single
                            // attempt and its error is ignored.
                            if ((!hstouchXcpLuftbad & sScEr.IsError))
                            {
                                Thread.Sleep(100);
                                sScEr = oCB.EnterBootloader();
                            }
                            if ((!hstouchXcpLuftbad & sScEr.IsError))
                            {
                                result = ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
                            }
                        }

                        // Timing for connecting and entering the bootloader, logged on both paths.
                        ShowAndLogDebugMessage("Enter Bootloader Zeitmessung [ms]: " + Math.Round(DateTime.Now.Subtract(oInitTimestamp).TotalMilliseconds).ToString(), EDebugLevel.INFORMATION);
                        oInitTimestamp = DateTime.Now;
                    }

                    //Init Bootloader


                    if (result == ECommunicationError.OK)
                    {
                        // Every branch of the selection switch below either assigns a flasher or
                        // sets an error, so this is non-null whenever result is still OK at the
                        // flashing step.
                        IConcreteFlasher oConcreteFlasher = null;
                        oBL = null;
                        if ((oComm == null))
                        {
                            result = ECommunicationError.DEVICE_COMMUNICATION_ERROR;
                        }
                        else
                        {
                            try
                            {
                                //5 Define-Instantiate Bootloader
                                if (bFlashForXcpTunneling)
                                {
                                    // Tunneling skips detection: the class is set to TUNNELING,
                                    // and a new LDBootloader is opened on the same serial port
                                    // while the bridge enabled earlier is active.
                                    connectedBootloader = EBootloaderClasses.TUNNELING;
                                    oBL = new LDBootloader(oComm.SerialPort);
                                    oBL.InitSerialInterface();
                                }
                                else
                                {
                                    // Restricts detection to the serial-port bootloader classes
                                    // the box supports. Example: a box whose SupportedBootloader
                                    // holds no serial-port class masks to None, and the search
                                    // widens to ALL_SERIALPORT_BOOTLOADER.
                                    EBootloaderClasses loFilter = (oCB.SupportedBootloader & EBootloaderClasses.ALL_SERIALPORT_BOOTLOADER);
                                    if (loFilter == EBootloaderClasses.None)
                                    {
                                        loFilter = EBootloaderClasses.ALL_SERIALPORT_BOOTLOADER;
                                    }
                                    connectedBootloader = oComm.GetConnectedBootloader(loFilter, EDeviceClassifications.ALL);
                                    // The bootloader object is read from oComm.Bootloader rather
                                    // than created here, and its serial interface is initialised
                                    // before use.
                                    oBL = oComm.Bootloader;
                                    oBL.InitSerialInterface();
                                }

                                // The bootloader that actually answered must match the image. Most
                                // classes are checked against the image's target platform, which
                                // requires an application info header. Cypress, MISADEX and tunneling
                                // are checked against the bootloader the flash data names. The
                                // tunneling check is skipped when the image has no header.
                                if (bCheckHexFileControlboxIdentifier)
                                {
                                    switch (connectedBootloader)
                                    {
                                        case EBootloaderClasses.LD__R8C_STM32_FM4_STM8:
                                            // Passes when the header's platform is any of RENESAS,
                                            // STM32, FM4 or STM8.
                                            if (!((oFlashImageParser.AppInfoHeader.TargetPlatform == ETargetPlatformType.RENESAS) | (oFlashImageParser.AppInfoHeader.TargetPlatform == ETargetPlatformType.STM32) | (oFlashImageParser.AppInfoHeader.TargetPlatform == ETargetPlatformType.FM4) | (oFlashImageParser.AppInfoHeader.TargetPlatform == ETargetPlatformType.STM8)))
                                            {
                                                result = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                                            }

                                            break;


                                        case EBootloaderClasses.LD__RL78:
                                            // RL78 is checked on its own; it is not one of the
                                            // four platforms accepted for the class above.
                                            if (oFlashImageParser.AppInfoHeader.TargetPlatform != ETargetPlatformType.RL78)
                                            {
                                                result = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                                            }

                                            break;

                                        // PIC_HSBUS and PIC share one rule: the image must target
                                        // ETargetPlatformType.PIC.
                                        case EBootloaderClasses.PIC_HSBUS:
                                            if (oFlashImageParser.AppInfoHeader.TargetPlatform != ETargetPlatformType.PIC)
                                            {
                                                result = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                                            }

                                            break;

                                        case EBootloaderClasses.PIC:
                                            if (oFlashImageParser.AppInfoHeader.TargetPlatform != ETargetPlatformType.PIC)
                                            {
                                                result = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                                            }

                                            break;

                                        case EBootloaderClasses.LD_CYPRESS:
                                            if (oFlashImageParser.FlashData.SupportedBootloader != EBootloader.Cypress)
                                            {
                                                result = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                                            }
                                            break;

                                        case EBootloaderClasses.MISADEX_UART:
                                            if (oFlashImageParser.FlashData.SupportedBootloader != EBootloader.MISADEX)
                                            {
                                                result = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                                            }
                                            break;

                                        case EBootloaderClasses.TUNNELING:
                                            if ((oFlashImageParser.AppInfoHeader != null) && (oFlashImageParser.FlashData.SupportedBootloader != EBootloader.NRF51))
                                            {
                                                result = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                                            }
                                            break;

                                        default:
                                            break;
                                    }
                                }

                                // An incompatibility found above skips flasher selection, its
                                // timing log and flashing.
                                if (result == ECommunicationError.OK)
                                {

                                    //5 Instantiate FlashersWrapper Classes
                                    switch (connectedBootloader)
                                    {
                                        // For each known class, the inherited info and percentage
                                        // delegates are hooked into the bootloader so progress
                                        // reaches the same callbacks. With checks on, the
                                        // flasher's SupportedBootloader must also contain the
                                        // bootloader named by the image's FlashData; otherwise the
                                        // result is BOOTLOADER_NOT_SUPPORTED.
                                        case EBootloaderClasses.LD_CAN__FM3:
                                        case EBootloaderClasses.LD_HSBUS__STM8:
                                        case EBootloaderClasses.LD__R8C_STM32_FM4_STM8:
                                            oBL.InfoUpdateDelegate = oInfoDelegate;
                                            oBL.PercentageUpdate = oPercentageDelegate;
                                            // The cast throws InvalidCastException if oBL is not
                                            // an UnknownLDBootloader, and the catch below turns
                                            // that into FLASHING_GENERAL_ERROR. Contains is the
                                            // LINQ extension over the flasher's
                                            // SupportedBootloader sequence.
                                            oConcreteFlasher = new LDFlasher((UnknownLDBootloader)oBL, this.oFlashImageParser.FlashData);
                                            if (bCheckHexFileControlboxIdentifier && !oConcreteFlasher.SupportedBootloader.Contains(oFlashImageParser.FlashData.SupportedBootloader))
                                            {
                                                result = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                                            }

                                            break;


                                        case EBootloaderClasses.LD__RL78:
                                            oBL.InfoUpdateDelegate = oInfoDelegate;
                                            oBL.PercentageUpdate = oPercentageDelegate;
                                            oConcreteFlasher = new LDFlasher((UnknownLDBootloader)oBL, this.oFlashImageParser.FlashData);
                                            if (bCheckHexFileControlboxIdentifier && !oConcreteFlasher.SupportedBootloader.Contains(oFlashImageParser.FlashData.SupportedBootloader))
                                            {
                                                result = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                                            }
                                            break;

                                        case EBootloaderClasses.PIC_HSBUS:
                                            oBL.InfoUpdateDelegate = oInfoDelegate;
                                            oBL.PercentageUpdate = oPercentageDelegate;
                                            // On the plain path, oComm.Bootloader is the same
                                            // object as oBL, because oBL was read from it. The
                                            // tunneling path never reaches this case because it
                                            // always uses TUNNELING.
                                            oConcreteFlasher = new PICFlasher((PICBootloader)(PICOnCANBootloaderHSBUS)oComm.Bootloader, this.oFlashImageParser.FlashData);
                                            if (bCheckHexFileControlboxIdentifier && !oConcreteFlasher.SupportedBootloader.Contains(oFlashImageParser.FlashData.SupportedBootloader))
                                            {
                                                result = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                                            }
                                            break;

                                        case EBootloaderClasses.PIC:
                                            oBL.InfoUpdateDelegate = oInfoDelegate;
                                            oBL.PercentageUpdate = oPercentageDelegate;
                                            oConcreteFlasher = new PICFlasher((PICBootloader)oBL, this.oFlashImageParser.FlashData);
                                            if ((bCheckHexFileControlboxIdentifier && !oConcreteFlasher.SupportedBootloader.Contains(oFlashImageParser.FlashData.SupportedBootloader)))
                                            {
                                                result = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                                            }
                                            break;

                                        case EBootloaderClasses.TUNNELING:
                                            oBL.InfoUpdateDelegate = oInfoDelegate;
                                            oBL.PercentageUpdate = oPercentageDelegate;
                                            // LDFlasherForAdapter is used only for the tunneling
                                            // class and is given the LDBootloader created earlier.
                                            oConcreteFlasher = new LDFlasherForAdapter((UnknownLDBootloader)oBL, this.oFlashImageParser.FlashData);
                                            // For tunneling, Cypress and MISADEX, images without a
                                            // header skip the supported-bootloader check.
                                            if ((bCheckHexFileControlboxIdentifier && (oFlashImageParser.AppInfoHeader != null) && (!oConcreteFlasher.SupportedBootloader.Contains(oFlashImageParser.FlashData.SupportedBootloader))))
                                            {
                                                result = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                                            }
                                            break;
                                        case EBootloaderClasses.LD_CYPRESS:
                                            oBL.InfoUpdateDelegate = oInfoDelegate;
                                            oBL.PercentageUpdate = oPercentageDelegate;
                                            oConcreteFlasher = new LDCypressFlasher((CypressBootloader)oBL, this.oFlashImageParser.FlashData);
                                            if ((bCheckHexFileControlboxIdentifier && (oFlashImageParser.AppInfoHeader != null) && (!oConcreteFlasher.SupportedBootloader.Contains(oFlashImageParser.FlashData.SupportedBootloader))))
                                            {
                                                result = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                                            }
                                            break;
                                        case EBootloaderClasses.MISADEX_UART:
                                            oBL.InfoUpdateDelegate = oInfoDelegate;
                                            oBL.PercentageUpdate = oPercentageDelegate;
                                            oConcreteFlasher = new MISADEXFlasher((UnknownMISADEXBootloader)oBL, this.oFlashImageParser.FlashData);
                                            if ((bCheckHexFileControlboxIdentifier && (oFlashImageParser.AppInfoHeader != null) && (!oConcreteFlasher.SupportedBootloader.Contains(oFlashImageParser.FlashData.SupportedBootloader))))
                                            {
                                                result = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                                            }
                                            break;

                                        case EBootloaderClasses.None:
                                        case EBootloaderClasses.Unknown:
                                            {
                                                // No known bootloader answered. With checks on, the
                                                // box is probed once more: if it still connects, the
                                                // result is BOOTLOADER_ENTERBL_ERROR; otherwise it
                                                // is UNKNOWN_DEVICE_TYPE.
                                                if (bCheckHexFileControlboxIdentifier)
                                                {
                                                    if (!oCB.Connect().IsError)
                                                    {
                                                        result = ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
                                                    }
                                                    else
                                                    {
                                                        result = ECommunicationError.UNKNOWN_DEVICE_TYPE;
                                                    }
                                                }
                                                else if (oFlashImageParser.AppInfoHeader != null)
                                                {
                                                    // With checks off and a header present, the image's
                                                    // target platform picks the flasher. oBL is passed
                                                    // without the casts used in the named cases, except
                                                    // for GIGADEVICE32, which still casts to
                                                    // UnknownMISADEXBootloader.
                                                    switch(oFlashImageParser.AppInfoHeader.TargetPlatform)
                                                    {
                                                        case ETargetPlatformType.STM32:
                                                        case ETargetPlatformType.FM4:
                                                        case ETargetPlatformType.STM8:
                                                        case ETargetPlatformType.FM3:
                                                        case ETargetPlatformType.RL78:
                                                        case ETargetPlatformType.RENESAS:
                                                            oBL.InfoUpdateDelegate = oInfoDelegate;
                                                            oBL.PercentageUpdate = oPercentageDelegate;
                                                            oConcreteFlasher = new LDFlasher(oBL, this.oFlashImageParser.FlashData);
                                                            break;
                                                        case ETargetPlatformType.PIC:
                                                            oBL.InfoUpdateDelegate = oInfoDelegate;
                                                            oBL.PercentageUpdate = oPercentageDelegate;
                                                            oConcreteFlasher = new PICFlasher(oBL, this.oFlashImageParser.FlashData);
                                                            break;
                                                        case ETargetPlatformType.CYPRESS:
                                                            oBL.InfoUpdateDelegate = oInfoDelegate;
                                                            oBL.PercentageUpdate = oPercentageDelegate;
                                                            oConcreteFlasher = new LDCypressFlasher(oBL, this.oFlashImageParser.FlashData);
                                                            break;
                                                        case ETargetPlatformType.GIGADEVICE32:
                                                            oBL.InfoUpdateDelegate = oInfoDelegate;
                                                            oBL.PercentageUpdate = oPercentageDelegate;
                                                            oConcreteFlasher = new MISADEXFlasher((UnknownMISADEXBootloader)oBL, this.oFlashImageParser.FlashData);
                                                            break;
                                                        case ETargetPlatformType.NRF51:
                                                        case ETargetPlatformType.TLE987:
                                                        default:
                                                            // NRF51, TLE987 and unlisted platforms get the same
                                                            // Connect probe, so they are never flashed through
                                                            // this branch.
                                                            if (!oCB.Connect().IsError)
                                                            {
                                                                result = ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
                                                            }
                                                            else
                                                            {
                                                                result = ECommunicationError.UNKNOWN_DEVICE_TYPE;
                                                            }
                                                            break;
                                                    }
                                                }
                                                else
                                                {
                                                    // With no header and checks off, no flasher can be
                                                    // chosen.
                                                    result = ECommunicationError.UNKNOWN_DEVICE_TYPE;
                                                }
                                            }
                                            break;

                                        default:
                                            // HS C 700, JoyMini, HS Touch, HST CE
                                            if (bCheckHexFileControlboxIdentifier)
                                            {
                                                // Classes without their own case are never flashed.
                                                // With checks on they give BOOTLOADER_NOT_SUPPORTED;
                                                // with checks off the box is probed with Connect as
                                                // above.
                                                result = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                                            }
                                            else if (!oCB.Connect().IsError)
                                            {
                                                result = ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
                                            }
                                            else
                                            {
                                                result = ECommunicationError.UNKNOWN_DEVICE_TYPE;
                                            }
                                            break;
                                    }


                                    // Timing for bootloader detection, checks and flasher
                                    // selection, logged even when selection set an error.
                                    ShowAndLogDebugMessage("Init Bootloader Timing [ms]: " + Math.Round(DateTime.Now.Subtract(oInitTimestamp).TotalMilliseconds).ToString(), EDebugLevel.INFORMATION);
                                    oInitTimestamp = DateTime.Now;


                                    //5 dermalized
                                    if (result == ECommunicationError.OK)
                                    {
                                        // Hands the inherited BootloaderUpdater to the flasher
                                        // before starting. FlashFirmwareThreading's return value
                                        // becomes the method's result directly.
                                        oConcreteFlasher.BootloaderUpdater = BootloaderUpdater;
                                        result = FlashFirmwareThreading(oConcreteFlasher);
                                        ShowAndLogDebugMessage("Flash FW Timing [ms]: " + Math.Round(DateTime.Now.Subtract(oInitTimestamp).TotalMilliseconds).ToString(), EDebugLevel.INFORMATION);
                                        oInitTimestamp = DateTime.Now;
                                    }
                                }
                            }
                            catch (Exception)
                            {
                                // Catches any exception from bootloader detection through
                                // flashing, such as a failed cast above, and reports
                                // FLASHING_GENERAL_ERROR; the exception itself is not logged.
                                result = ECommunicationError.FLASHING_GENERAL_ERROR;
                            }
                        }
                    }
                }
                // Counted on every pass, successful or not, so iCounter is 1 after the single pass
                // whatever the result.
                iCounter += 1;
                // Tunneling cleanup runs after every pass, even a failed one, whenever the box is
                // a ControlBoxXCP. If oCB is still null, the pattern match is false and nothing is
                // sent. The status of the disable request is not read, so it cannot change result.
                if (bFlashForXcpTunneling && oCB is ControlBoxXCP oCBXCPClean)
                {
                    oCBXCPClean.ManageAdapterInterface(ControlBoxXCP.ECMD_USER_SUB_COMMAND_MANAGE_ADAPTER_INTERFACE_OPERATION_MODE.MANAGE_ADAPTER_INTERFACE_BRIDGE, ControlBoxXCP.ECMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS.MANAGE_ADAPTER_INTERFACE_BRIDGE_DISABLE);
                    ShowAndLogDebugMessage("Adapter Flashing -> Disable Tunneling", EDebugLevel.INFORMATION);
                }

                // iCounter was already incremented, so iCounter - 1 is the zero-based index of the
                // pass just finished; the single pass logs as "Flash Loop 0".
                ShowAndLogDebugMessage("Flash Loop " + (iCounter - 1).ToString() + " Timing [ms]: " + Math.Round(DateTime.Now.Subtract(oLoopTimestamp).TotalMilliseconds).ToString(), EDebugLevel.INFORMATION);
                oLoopTimestamp = DateTime.Now;
            }

            //if there is only OK in the End then no device available
            if ((iCounter == 0) && (result == ECommunicationError.OK))
            {
                result = ECommunicationError.FLASHING_INV_DEVICE_COUNT_CONNECTED;
            }

            // A rejection by the compatibility check before the loop also leaves iCounter at 0,
            // but result is then not OK, so that code is returned unchanged.
            return result;

        }


    }
}
