/*
 * Drives a firmware update of a LOGIClink. FlashFirmware checks whether the loaded image targets
 * the BLE module, limits the device class to LOGIClink, sends the device into its bootloader,
 * builds a LOGIClink bootloader on the communication object's serial port and hands a
 * LOGIClinkFlasher to the base class's threaded flashing. Each step runs only while the running
 * error code is still OK, so the first failure skips every later step and is the value returned.
 * The method reads and writes state kept in SubFlasher: the image parser, the communication
 * object, the progress delegates and the controlbox-identifier check flag. Private helpers forward
 * log messages, with the caller's file, member and line, to the shared Communication logger.
 */
using GarroVik.Communication;
using GarroVik.Communication.Accessory;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.FlashTool.Interfaces;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;

namespace GarroVik.FlashTool.PortTypeFlasher
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    internal class FlasherLOGIClink : SubFlasher
    {
        /// <summary>
        /// Source tag handed, wrapped in a Lazy, to Communication.ShowAndLogDebugMessage by every
        /// helper below.
        /// </summary>
        private static string C_DEBUG_NAME = "SUB_FLASHER_LL";

        /// <summary>
        /// Instance shortcut with no port; it passes the captured caller file, member and line on
        /// explicitly, so the log names the original caller and not this helper.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null,
        //
        //This code is weird but in order to support auto collecting call context data this is needed!
        //
                [CallerFilePath] string filePath = "",
                [CallerMemberName] string memberName = "",
                [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, port: null, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Wraps the ready-made text in a Lazy so all overloads end in the single Lazy-based method
        /// below.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
        //
        //This code is weird but in order to support auto collecting call context data this is needed!
        //
                [CallerFilePath] string filePath = "",
                [CallerMemberName] string memberName = "",
                [CallerLineNumber] int callingLineNum = -1)
        {
            Lazy<string> sLazyStr = new Lazy<string>(() => s);
            ShowAndLogDebugMessageStatic(sLazyStr, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Every message path ends here; name, thread ID and text are Lazy values, so each string
        /// is produced only when the logger reads its Value.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
        //
        //This code is weird but in order to support auto collecting call context data this is needed!
        //
                [CallerFilePath] string filePath = "",
                [CallerMemberName] string memberName = "",
                [CallerLineNumber] int callingLineNum = -1)
        {
            Lazy<string> sLazyDebugName = new Lazy<string>(() => C_DEBUG_NAME);
            Lazy<string> sLazyThreadID = new Lazy<string>(() => GarroVik.Communication.Communication.GetThreadID());
            GarroVik.Communication.Communication.ShowAndLogDebugMessage(sLazyDebugName, sLazyThreadID, s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Appends the bytes as hex via BitConverter.ToString, e.g. { 0x01, 0xAB } gives "01-AB"; a
        /// null or zero-length array gives "null|empty". The text is built inside the Lazy, so the
        /// conversion happens only when the message is read.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data,
        //
        //This code is weird but in order to support auto collecting call context data this is needed!
        //
                [CallerFilePath] string filePath = "",
                [CallerMemberName] string memberName = "",
                [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + (data != null && data.Length != 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, port: null, e: null, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Function updates the given LOGIClink
        /// </summary>
        /// <param name="oLimitToDeviceClass">Limits the device classes which should be updated; only LOGIClinks are supported</param>
        /// 
        /// <returns>OK if successful, an error code otherwise.</returns>
        internal override ECommunicationError FlashFirmware(EDeviceClasses oLimitToDeviceClass)
        {
            // Running result of the whole update; every step below is guarded by a check that it
            // is still OK.
            ECommunicationError iRetVal = ECommunicationError.OK;
            // Result of the last EnterBootloader call; it starts as OK and is only replaced in
            // step 1.
            SCommunicationError iRetVal1 = new SCommunicationError(ECommunicationError.OK);
            // Reset after each step, so every timing log shows only the time of the step just
            // finished.
            DateTime startInitTiming = DateTime.Now;
            // Never reset, so the per-loop log shows the total time since the method started.
            DateTime startFlashFWTiming = DateTime.Now;
            IBootloader oBootloader;
            // Zero-based pass count; shown one-based to the device-count callback and checked
            // after the loop.
            int iUpperCounter = 0;
            int iDeviceCount = 1;

            // Without an app info header the BLE check is skipped and the flag keeps whatever
            // value it already had.
            if (oFlashImageParser.AppInfoHeader != null)
            {
                ///Simplicity Module uses NRF52 based BLE Module Updating!
                bool bIsFlashImageForBLEModule = (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.SIMPLICITYFRAMECONTROL_BLE_MODULE) ||
                                                  oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.BOOTLOADER_NRF51) //OLD backwards compability
                                                );

                // This method only ever sets the shared flag to true, so it stays set on this
                // instance for the checks below and for later calls.
                if (bIsFlashImageForBLEModule)
                {
                    ShowAndLogDebugMessage("Hex file for BLE module", EDebugLevel.INFORMATION);
                    bCheckHexFileControlboxIdentifier = true;
                }
            }


            // Bitwise AND on the flag enum drops every class but LOGIClink; a request without the
            // LOGIClink bit becomes None and is then widened back to LOGIClink.
            oLimitToDeviceClass &= EDeviceClasses.LOGIClink; //we only support LL

            //Keep the consitency for the case of communicating with a LOGIClink
            if (oLimitToDeviceClass == EDeviceClasses.None)
                oLimitToDeviceClass = EDeviceClasses.LOGIClink;

            // The out value is discarded; only the detected device type is used.
            EDevice iConnectedDevice = oComm.GetConnectedDevice(oLimitToDeviceClass, false, out bool _);

            // A BLE image may only go to a connected LOGIClink if the image declares the LOGIClink
            // API bootloader; otherwise the update stops here, before the device is touched.
            if (bCheckHexFileControlboxIdentifier && 
                iConnectedDevice != EDevice.None && iConnectedDevice != EDevice.Unknown &&
                iConnectedDevice == EDevice.LOGIClink && oFlashImageParser.FlashData.SupportedBootloader != EBootloader.LOGIClinkAPI)
            {
                iRetVal = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
            }

            // GUIUpdate after the log lets the user interface process pending work between the
            // slow steps.
            ShowAndLogDebugMessage("Init Timing [ms]: " + Math.Round((DateTime.Now).Subtract(startInitTiming).TotalMilliseconds).ToString(), EDebugLevel.INFORMATION);
            startInitTiming = DateTime.Now;
            GarroVik.Communication.Communication.GUIUpdate();

            // Selects the case taken in step 2: None or Unknown, LOGIClink API flasher, or any
            // other bootloader class.
            EBootloaderClasses iMultiFlashBootloaderClass = EBootloaderClasses.None;

            // Counts passes and indexes ControlBoxes in step 0; with one device it stays 0 during
            // the single pass.
            int iFlashRetryCounter = 0;

            iDeviceCount = 1; //Is LL
            //Check, if we do have multiple LOGIClinks conneted
            if (iConnectedDevice != EDevice.LOGIClink)
            {
                // When the connected device is not a LOGIClink, the bootloader class is asked from
                // the communication object, restricted to the LOGIClink API flasher class.
                iMultiFlashBootloaderClass = oComm.GetConnectedBootloader(EBootloaderClasses.LOGICLINK_API_FLASHER, true, EDeviceClassifications.ALL);
            } else
            {
                // A device already seen as LOGIClink is taken to use the LOGIClink API flasher
                // without a query.
                iMultiFlashBootloaderClass = EBootloaderClasses.LOGICLINK_API_FLASHER;

            }
            // The device count is fixed at one, so the loop body runs at most once.
            iDeviceCount = 1; //Is LL

            // Stops after the first failure or once every counted device has had its pass.
            while (iRetVal == ECommunicationError.OK & iFlashRetryCounter < iDeviceCount)
            {
                ControlBox oLL = null;
                // Reports the one-based index of the device now being handled together with the
                // total.
                invokeDeviceCountUpdate(iUpperCounter + 1, iDeviceCount);
                bool bCritical = false; //CRITICAL ERROR

                // A missing communication object turns every later step of this pass into a skip.
                if (oComm == null)
                {
                    iRetVal = ECommunicationError.DEVICE_COMMUNICATION_ERROR;
                }


                //--------------------                STEP 0: Search for a controlbox to send EnterBootloader                       
                if (iRetVal == ECommunicationError.OK)
                {
                    //-------------*******Search for a controlbox******-------------
                    oLL = null;
                    // With no controlbox object or no detected device, a fresh LOGIClink is
                    // created on the existing serial port.
                    if ((oComm.ControlBox == null) | (iConnectedDevice == EDevice.None))
                    {
                        oLL = new LOGIClink(oComm.SerialPort);

                    }
                    else if (iConnectedDevice <= EDevice.LIN_Analyser) //Indicator for single update
                    {
                        oLL = new LOGIClink(oComm.SerialPort);
                    }
                    else
                    {
                        // For several devices the controlbox is taken by pass index and its serial
                        // interface is set up before use.
                        oLL = oComm.ControlBoxes[iFlashRetryCounter];
                        ///In a case we have or see a EETool --> We cannot choose by index as this is not the
                        ///visible controlbox index that we would need
                        ///--> Connect to this controlbox, which is a better way of addressing
                        oLL.InitSerialInterface();
                    }
                } //if (iRetVal == eCommunicationError.OK)


                //--------------------                STEP 1: Do the flash invocation of a controlbox to move it to it's bootloader                        
                if (iRetVal == ECommunicationError.OK)
                {
                    // On the single pass iRetVal1 still holds its initial OK here, so bCritical
                    // stays false and a failed entry gets one retry.
                    if (iRetVal1.IsError)
                    {
                        ///This is critical error: There was an error entering the controlbox bootloader but controlboxes were detecting
                        bCritical = true;
                    }

                    //Execute entering bootloder
                    invokeInfoUpdate("Enter Bootloader...");
                    invokePercentageUpdate(0);
                    ShowAndLogDebugMessage("Now entering Bootloader -> Destroys FW", EDebugLevel.VERBOSE);
                    // The returned value is checked below, and bCritical decides whether the retry
                    // and the error mapping apply.
                    iRetVal1 = oLL.EnterBootloader();
                    if (!bCritical && iRetVal1.IsError)
                    {
                        // retry
                        Thread.Sleep(100);
                        // One retry after 100 ms; a second failure ends the update with
                        // BOOTLOADER_ENTERBL_ERROR.
                        iRetVal1 = oLL.EnterBootloader();
                    }
                    if (!bCritical && iRetVal1.IsError)
                    {
                        iRetVal = ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
                    }

                    ShowAndLogDebugMessage("Enter Bootloader Timing [ms]: " + Math.Round(DateTime.Now.Subtract(startInitTiming).TotalMilliseconds), EDebugLevel.INFORMATION);
                    startInitTiming = DateTime.Now;
                }

                //--------------------                STEP 2: Check if loader has been detected > Flash BL. If not an error has occured                        
                if (iRetVal == ECommunicationError.OK)
                {
                    // Only the LOGIClink API case of the switch below assigns this; every other
                    // case sets an error, so step 2.1 only runs with a flasher set.
                    GarroVik.Communication.FlashTool.Interfaces.IConcreteFlasher oConcreteFlasher = null;
                    oBootloader = null;
                    if (oComm == null)
                    {
                        iRetVal = ECommunicationError.DEVICE_COMMUNICATION_ERROR;
                    }
                    else
                    {

                        // Any exception in bootloader setup or flashing becomes
                        // FLASHING_GENERAL_ERROR, which also ends the loop.
                        try
                        {
                            // Replaces the communication object's bootloader with a new LOGIClink
                            // on the same serial port; later code reads it back through
                            // oComm.Bootloader.
                            oComm.Bootloader = new LOGIClink(oComm.SerialPort);
                            
                            oBootloader = oComm.Bootloader;
                            oBootloader.InitSerialInterface();
                            // Repeats the image compatibility check now that the bootloader class
                            // is known.
                            if (bCheckHexFileControlboxIdentifier &&
                                iMultiFlashBootloaderClass == EBootloaderClasses.LOGICLINK_API_FLASHER && 
                                oFlashImageParser.FlashData.SupportedBootloader != EBootloader.LOGIClinkAPI)
                                iRetVal = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;

                            if (iRetVal == ECommunicationError.OK)
                            {
                                switch (iMultiFlashBootloaderClass)
                                {
                                    case EBootloaderClasses.None:
                                    case EBootloaderClasses.Unknown:
                                        {
                                            if (bCheckHexFileControlboxIdentifier)
                                            {
                                                // A device that still answers Connect has not
                                                // entered its bootloader, which is reported as an
                                                // entry error; one that does not answer is reported
                                                // as an unknown device type.
                                                if (!oLL.Connect().IsError)
                                                {
                                                    iRetVal = ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
                                                }
                                                else
                                                    iRetVal = ECommunicationError.UNKNOWN_DEVICE_TYPE;
                                            }
                                            else
                                                iRetVal = ECommunicationError.NO_DEVICE_DETECTED_ERROR;
                                            break;
                                        }
                                    case EBootloaderClasses.LOGICLINK_API_FLASHER:
                                        {
                                            // The bootloader reports progress through the same
                                            // delegates the caller gave this flasher.
                                            oBootloader.InfoUpdateDelegate = oInfoDelegate;
                                            oBootloader.PercentageUpdate = oPercentageDelegate;
                                            // The flasher gets the image path from the parser, not
                                            // the image bytes.
                                            oConcreteFlasher = new Flasher.LOGIClinkFlasher((LOGIClink)oBootloader, oFlashImageParser.FilePath);
                                            // The Linq Contains check rejects images whose
                                            // bootloader is not in the flasher's supported list.
                                            if (bCheckHexFileControlboxIdentifier && !oConcreteFlasher.SupportedBootloader.Contains(oFlashImageParser.FlashData.SupportedBootloader))
                                                iRetVal = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                                            break;
                                        }
                                    default:
                                        {
                                            // With the identifier check active, any other
                                            // bootloader class is rejected outright; without it,
                                            // the same Connect test as above picks the error code.
                                            if (bCheckHexFileControlboxIdentifier)
                                                iRetVal = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                                            else
                                            {
                                                if (!oLL.Connect().IsError)
                                                {
                                                    iRetVal = ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
                                                }
                                                else
                                                    iRetVal = ECommunicationError.UNKNOWN_DEVICE_TYPE;
                                            }
                                            break;

                                        }
                                }
                                ShowAndLogDebugMessage("Init Bootloader Timing [ms]: " + Math.Round(DateTime.Now.Subtract(startInitTiming).TotalMilliseconds), EDebugLevel.INFORMATION);
                                startInitTiming = DateTime.Now;
                                //
                                // Step 2.1: Flash FW
                                //
                                if (iRetVal == ECommunicationError.OK)
                                {
                                    // Passes the base class's bootloader-update setting on to the
                                    // concrete flasher.
                                    oConcreteFlasher.BootloaderUpdater = BootloaderUpdater;
                                    // Blocks until the flashing thread ends while the user
                                    // interface is kept updated; an exception from flashing is
                                    // rethrown here and mapped by the catch above.
                                    iRetVal = FlashFirmwareThreading(oConcreteFlasher);
                                    ShowAndLogDebugMessage("Flash FW Timing [ms]: " + Math.Round(DateTime.Now.Subtract(startInitTiming).TotalMilliseconds), EDebugLevel.INFORMATION);
                                    startInitTiming = DateTime.Now;
                                }
                            }
                        }
                        catch (Exception) { iRetVal = ECommunicationError.FLASHING_GENERAL_ERROR; }
                    }
                } //if (iRetVal == eCommunicationError.OK)

                // Advanced on every pass, even a failed one, so the loop condition always moves
                // forward.
                iFlashRetryCounter++;
                ShowAndLogDebugMessage("Flash Loop " + iUpperCounter + " Timing [ms]: " + Math.Round(DateTime.Now.Subtract(startFlashFWTiming).TotalMilliseconds), EDebugLevel.INFORMATION);
                iUpperCounter++;
            } //while (iRetVal == eCommunicationError.OK  & iFlashRetryCounter < iDeviceCount)

            // iUpperCounter stays 0 only when the loop never ran, for example when the early image
            // check already failed. In that case the original error is kept; the device-count
            // error is only reported when no other error was set.
            if (iUpperCounter == 0 && iRetVal == ECommunicationError.OK)
            {
                iRetVal = ECommunicationError.FLASHING_INV_DEVICE_COUNT_CONNECTED;
            }
            return iRetVal;
        } //FlashFirmware  
    }
}
