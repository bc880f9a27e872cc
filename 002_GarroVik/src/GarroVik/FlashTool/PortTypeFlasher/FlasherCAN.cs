/*
 * Flashes firmware from an already parsed hex image onto devices reached over CAN through a USB
 * bridge serial port. FlashFirmware first detects the connected device and checks the image
 * against LOGICdrive control boxes. It then probes for devices already waiting in a bootloader,
 * trying FM3 over CAN, then PIC, then STM8. Its main loop picks a control box, enters its
 * bootloader unless bootloaders were already found, takes the next entry from oComm.BootloaderList
 * and builds a PIC or LD flasher for it. Each stage runs only while the running result is still
 * OK, and the small private helpers send every debug message to the shared logger under one tag.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading;

using GarroVik.Communication.CAN.BL;
using GarroVik.Communication.CAN.Base;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.FlashTool.Interfaces;
using GarroVik.Communication.UART.Accessory;
using GarroVik.Communication.Wrapper.Adapter;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.FlashTool.DataTypes;
using GarroVik.FlashTool.Flasher;
using GarroVik.FlashTool.PortTypeFlasher;

namespace GarroVik.FlashTool.PortTypeFlasher
{
  /// <summary>
  /// Class for FlasherCAN
  /// </summary>
  [EditorBrowsableAttribute(EditorBrowsableState.Always)]
  internal class FlasherCAN : SubFlasher
  {

    private static String C_DEBUG_NAME = "SUB_FLASHER_CAN";

    #region [public methods]
    /// <summary>
    /// The caller-info defaults are filled in at the caller of this wrapper and passed on
    /// explicitly, so the log shows the real call site rather than this method. No port identifier
    /// is given.
    /// </summary>
    private void ShowAndLogDebugMessage(String s, EDebugLevel iDebugLevel, Exception e = null, [System.Runtime.CompilerServices.CallerFilePath] String filePath = "", [System.Runtime.CompilerServices.CallerMemberName] String memberName = "", [System.Runtime.CompilerServices.CallerLineNumber] Int32 callingLineNum = -1)
    {
      ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
    }

    private static void ShowAndLogDebugMessageStatic(String s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [System.Runtime.CompilerServices.CallerFilePath] String filePath = "", [System.Runtime.CompilerServices.CallerMemberName] String memberName = "", [System.Runtime.CompilerServices.CallerLineNumber] Int32 callingLineNum = -1)
    {
      // Wraps the finished string in a Lazy so that all logging goes through the single Lazy-based
      // overload below.
      ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
    }

    private static void ShowAndLogDebugMessageStatic(Lazy<String> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [System.Runtime.CompilerServices.CallerFilePath] String filePath = "", [System.Runtime.CompilerServices.CallerMemberName] String memberName = "", [System.Runtime.CompilerServices.CallerLineNumber] Int32 callingLineNum = -1)
    {
      // The tag and the thread id are passed as Lazy values, so GetThreadID runs only if the
      // logger reads that value.
      GarroVik.Communication.Communication.ShowAndLogDebugMessage(new Lazy<String>(() => C_DEBUG_NAME),
        new Lazy<String>(() => GarroVik.Communication.Communication.GetThreadID()),
        s,
        iDebugLevel,
        port,
        e,
        filePath,
        memberName,
        callingLineNum);
    }

    private void ShowAndLogDebugMessage(String s, EDebugLevel iDebugLevel, Byte[] data, [System.Runtime.CompilerServices.CallerFilePath] String filePath = "", [System.Runtime.CompilerServices.CallerMemberName] String memberName = "", [System.Runtime.CompilerServices.CallerLineNumber] Int32 callingLineNum = -1)
    {
      // BitConverter.ToString gives dash-separated hex pairs, so { 0x01, 0xAB } logs as "s :
      // 01-AB", and a null or empty array logs as "s : null|empty". The formatting sits inside the
      // Lazy and runs only when the message is read.
      ShowAndLogDebugMessageStatic( new Lazy<String>(() => s+" : "+(((data != null) && (data.Length != 0))?BitConverter.ToString(data):"null|empty")), iDebugLevel, null, null, filePath, memberName, callingLineNum );
    }

    /// <summary>
    ///  This function will flash the firmware from the loaded flash HEX-File and will transmit the process to the MCD FlashTool GUI. The Flash HEX-File need to be parsed before calling this function.
    /// </summary>
    /// <param name="oLimitToDeviceClass">Limit flashing to a devices class</param>
    /// <returns>On error return ECommunicationError different from ECommunicationError.OK</returns>
    internal override ECommunicationError FlashFirmware(EDeviceClasses oLimitToDeviceClass)
    {
    // oerr holds the result of each control-box call, and iRetVal is the overall result. Every
    // later stage and the loop condition test iRetVal, so the first error stops all further work
    // and is returned.
    SCommunicationError oerr = new SCommunicationError(ECommunicationError.OK);
    ECommunicationError iRetVal = ECommunicationError.OK;

    // startTime is reset after each phase so that each timing log covers one phase. startLoopTime
    // is never reset, so the per-loop log reports the time elapsed since the method started.
    DateTime startTime = DateTime.Now;
    DateTime startLoopTime = DateTime.Now;
    USB2LOGICdrive.SendSystemWakeUp(oComm.SerialPort);

    // Keeps only the CAN classes. If none remain, for example when the caller passed only non-CAN
    // classes, it falls back to all CAN devices, so from here on the class is never None.
    oLimitToDeviceClass &= EDeviceClasses.ALL_CAN_DEVICES;

    if(oLimitToDeviceClass == EDeviceClasses.None)
    {
      oLimitToDeviceClass = EDeviceClasses.ALL_CAN_DEVICES;
    }

    Boolean detectionSuccess;
    // oComm.ControlBoxes is read after this call to count and select the control boxes to flash.
    EDevice eDevice = oComm.GetConnectedDevice(oLimitToDeviceClass, false, out detectionSuccess);

    // The hex-file checks run only for LOGICdrive devices. This flag also gates the bootloader
    // platform check and the supported-bootloader checks inside the loop.
    bCheckHexFileControlboxIdentifier = ( ( eDevice == EDevice.LOGICdrive ) || ( eDevice == EDevice.LOGICdrive_KB ) );

    if(bCheckHexFileControlboxIdentifier)
    {
        switch(eDevice)
        {
        case EDevice.None:
        case EDevice.Unknown:
        {
        }
        break;
        case EDevice.LOGICdrive:
        case EDevice.LOGICdrive_KB:
        {
            // Checks every control box's internal product type against the image's app info
            // header. The first unsupported box sets HEXFILE_INCOMPATIBLE_ERROR and stops the
            // scan, and the flash loop then never starts.
            foreach(ControlBox cb in oComm.ControlBoxes)
            {
                if(!oFlashImageParser.AppInfoHeader.isDeviceSupported(eDevice, (EProductType)cb.ControlboxVersionInfo.InternalProductType)) {
                    iRetVal = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                    break;
                }
            }
            break;
        }
        case EDevice.UnknownXCP:
        case EDevice.UnknownLogicX:
        case EDevice.UnknownCBXX:
        case EDevice.UnknownTestDevice:
        case EDevice.UnknownHandsetDevice:
        case EDevice.UnknownXCPOnCAN:
        {
        }
        break;
		}

    }

    // Logs how long wake-up, detection and the compatibility check took.
    ShowAndLogDebugMessage("Init Timing [ms]: " + (Math.Round(DateTime.Now.Subtract(startTime).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);

    startTime = DateTime.Now;

    GarroVik.Communication.Communication.GUIUpdate();

    // bMultiFlashingMode is set once and stays true. bMultiFlashingSupportPresent starts as
    // "bootloaders were found on the bus" and later means "entries remain in BootloaderList to
    // flash".
    Boolean bMultiFlashingMode = false;
    Boolean bMultiFlashingSupportPresent = false;

    /// List storing all controlboxes having set the MultiDeviceSupport flag
    List<StructVersionInfo> lstDetectedControlboxesInfo = new List<StructVersionInfo>();

    /// Placeholder storing currently read bootloader information
    EBootloaderClasses eBootloader = EBootloaderClasses.None;

    /// Controls the overall repetitions of the flashing-connect-flash-loop
    Int32 cntConnectedLoop = 0;
    /// Location of the next BL to flash in the bootloader list
    Int32 cntConnectedBootloader = 0;

    /// Count of to-be-flashed controlboxes
    Int32 totalCountToFlash = 1;
    /// Count of controlboxes detected on the bus
    Int32 totalCountDetected = 0;
    /// Count of to-be-flashed bootloaders (1 non-multi flashing modes)
    Int32 totalCountConnected = 0;
    /// Count of bootloaders left to flash in this flash-loop iteration
    Int32 currentCountConnectedBootloader = 0;


    // Index into the control-box list and count of boxes already handled. It advances only in
    // iterations where no bootloader entries remain.
    Int32 iDeviceCount = 0;

    //dependencies on device type should be consitent: EDevice Class remains always none if ConnectedDevice is none
    if((oLimitToDeviceClass == EDeviceClasses.None) ||
       (oLimitToDeviceClass.HasFlag(EDeviceClasses.XCPOnCANDevices)))
    {
     //check if multiflashing logicdrives available
     totalCountToFlash = (eDevice != EDevice.None) ? oComm.ControlBoxes.Count : 0;

     // totalCountToFlash now holds the number of detected control boxes, or 0 when no device was
     // found.
     ShowAndLogDebugMessage("Get All Connected BL Start Timing [ms]: " + (Math.Round(DateTime.Now.Subtract(startTime).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);

     startTime = DateTime.Now;
     // Asks the bus for FM3 CAN bootloaders. Finding any means devices are already in bootloader
     // mode and are flashed from the bootloader list instead of through their control boxes.
     eBootloader = oComm.GetConnectedBootloader(EBootloaderClasses.LD_CAN__FM3, true);

     bMultiFlashingSupportPresent = (eBootloader != EBootloaderClasses.None);
     
    }

    //if there are no MultiFlashing supported controllboxes present go on with PIC
    if(((oLimitToDeviceClass == EDeviceClasses.None) ||
       (oLimitToDeviceClass.HasFlag(EDeviceClasses.DORTERIOHandsetDevices))) && (!bMultiFlashingSupportPresent) && (totalCountToFlash == 0))
    {
      // The PIC probe runs only when the FM3 probe found nothing and no control boxes were
      // counted.
      eBootloader = oComm.GetConnectedBootloader(EBootloaderClasses.PIC_HSBUS);       // If not, continue to search for PICs
      bMultiFlashingSupportPresent = (eBootloader != EBootloaderClasses.None);
    }

    //if there are no MultiFlashing supported controllboxes found go on with STM if power supply is limited or not limited
    if(((oLimitToDeviceClass == EDeviceClasses.None) ||
       (oLimitToDeviceClass.HasFlag(EDeviceClasses.PowerSupply))) && (!bMultiFlashingSupportPresent) && (totalCountToFlash == 0))
    {
      // The STM8 probe runs last, under the same conditions. eBootloader keeps the class of the
      // probe that succeeded, and the switches inside the loop depend on that value.
      eBootloader = oComm.GetConnectedBootloader(EBootloaderClasses.LD_HSBUS__STM8);       // If not, continue to search for STMs
      bMultiFlashingSupportPresent = (eBootloader != EBootloaderClasses.None);
    }
    
    if(bMultiFlashingSupportPresent)
    {
      // Example: three bootloaders found gives currentCountConnectedBootloader =
      // totalCountConnected = 3. The version info of the control boxes flagged for multi-device
      // support is kept in detection order, and iDeviceCount later indexes this list.
      currentCountConnectedBootloader = oComm.BootloaderList.Count;
      totalCountConnected = currentCountConnectedBootloader;
      bMultiFlashingMode = true;
      if(bMultiFlashingMode)
      {
        oComm.ControlBoxes.ForEach(o => { if(o.ControlboxVersionInfo.MultiDeviceSupport)
                                          {
                                            lstDetectedControlboxesInfo.Add(o.ControlboxVersionInfo);
                                          } });
      }

    }

    ShowAndLogDebugMessage("Get All Connected BL Stop Timing [ms]: " + (Math.Round(DateTime.Now.Subtract(startTime).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);

    startTime = DateTime.Now;

    // Finding neither bootloaders nor control boxes is an error here. totalCountDetected keeps the
    // number of control boxes for the final count checks. Example: 2 boxes plus 3 bootloaders
    // means 5 devices are expected in total.
    if((oLimitToDeviceClass == EDeviceClasses.None) ||
    oLimitToDeviceClass.HasFlag(EDeviceClasses.XCPOnCANDevices))
    {

      if(!(bMultiFlashingSupportPresent) && (totalCountToFlash == 0))
      {
        iRetVal = ECommunicationError.FLASHING_INV_DEVICE_COUNT_CONNECTED;
      }
      totalCountDetected = totalCountToFlash;

    }
    else
    {
      // Without the XCPOnCAN class a single device is assumed, so the loop covers one control box.
      totalCountToFlash = 1;
    }

    // The loop repeats while no error has occurred and either control boxes remain by index or
    // bootloader entries remain in the list.
    while((iRetVal == ECommunicationError.OK ) && (iDeviceCount < totalCountToFlash || bMultiFlashingSupportPresent))
    {
      ControlBox currentControlBox = null;
      IBootloader currentBL = null;

      // Progress is reported 1-based against all expected devices. For example, the first pass
      // with 2 boxes and 3 bootloaders shows 1 of 5.
      invokeDeviceCountUpdate( cntConnectedLoop+1,  totalCountToFlash + totalCountConnected);

      // Each pass re-initialises and connects the bridge's serial interface and wakes the system
      // again before talking to a device.
      USB2LOGICdrive.InitSerialInterface(oComm.SerialPort, 100, 100);

      USB2LOGICdrive.Connect(oComm.SerialPort);

      USB2LOGICdrive.SendSystemWakeUp(oComm.SerialPort);

      // Set when the control box's Connect fails. In that case a failing EnterBootloader is
      // ignored and the pass goes on to look for a bootloader directly.
      Boolean forceAccessoryFlashing = false;
      if(oComm != null)
      { }
      else
      {
        iRetVal = ECommunicationError.DEVICE_COMMUNICATION_ERROR;
      }

      if(iRetVal == ECommunicationError.OK)
      {
        currentControlBox = null;
        currentBL = null;

        // With no control box or no detected device, the box type is chosen from the image header.
        // An HSTOUCH COMPACT_ECO image gives HSTOUCH2, any other HSTOUCH image gives HSTOUCH, and
        // DMUI_TOUCH_COMFORT gives HSTOUCH2. Anything else, or a null header because ?? yields
        // false, gives a generic XCP-on-CAN box.
        if((( oComm.ControlBox == null ) || (eDevice == EDevice.None)) )
        {
          if(oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.HSTOUCH)??false)
          {
            if(oFlashImageParser.AppInfoHeader?.isProductVariantSupported(EProductType.HSTOUCH, EInternalProductVariant.COMPACT_ECO)??false)
            {
              currentControlBox = new HSTOUCH2(this.oComm.SerialPort);
            }
            else if(oFlashImageParser.AppInfoHeader?.isProductVariantSupported(EProductType.HSTOUCH, EInternalProductVariant.STANDARD)??false)
            {
              currentControlBox = new HSTOUCH(this.oComm.SerialPort, true);
            }
            else
            {
              currentControlBox = new HSTOUCH(this.oComm.SerialPort, true);
            }
          }
          else if(oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.DMUI_TOUCH_COMFORT)??false)
          {
            currentControlBox = new HSTOUCH2(this.oComm.SerialPort);
          }
          else
          {
            currentControlBox = new UnknownXCPOnCANControlbox(this.oComm.SerialPort);
          }

        }
        else if(eDevice <= EDevice.Unknown)
        {
          if(oComm.Bootloader.BootloaderVersionInfo.BootloaderType == EBootloader.PIC)
          {
            currentControlBox = new HSTOUCH(this.oComm.SerialPort, true);
          }
          else if(oFlashImageParser.AppInfoHeader?.isProductTypeSupported(EProductType.HSTOUCH)??false)
          {
            currentControlBox = new HSTOUCH(this.oComm.SerialPort, true);
          }
          else
          {
            currentControlBox = new UnknownXCPOnCANControlbox(this.oComm.SerialPort);
          }
        }
        else
        {
          // The iDeviceCount-th multi-device entry is matched to a control box by the string form
          // of its NetworkNodeIdentification. When a match exists, the box actually used is
          // ControlBoxes[iDeviceCount], and the Find result only confirms the match.
          if(bMultiFlashingMode)
          {
            StructVersionInfo oVersionInfo = new StructVersionInfo();
            if((lstDetectedControlboxesInfo.Count > iDeviceCount))
            {
              oVersionInfo = lstDetectedControlboxesInfo[iDeviceCount];
              currentControlBox = oComm.ControlBoxes.Find(item => item.ControlboxVersionInfo.NetworkNodeIdentification.ToString().CompareTo(oVersionInfo.NetworkNodeIdentification.ToString()) == 0);
              if(currentControlBox != null)
              {
                currentControlBox = oComm.ControlBoxes[iDeviceCount];
                currentControlBox.InitSerialInterface();
              }
              else
              {
                // No box with that node identification was found.
                iRetVal = ECommunicationError.COMMUNICATION_OR_ADDRESS_CONFLICT_ERROR;
              }
            }
            else
            {
              // There are fewer multi-device entries than the current index.
              iRetVal = ECommunicationError.COMMUNICATION_OR_ADDRESS_CONFLICT_ERROR;
            }
          }
          else
          {
            // The loop condition keeps iDeviceCount below totalCountToFlash, which is the
            // control-box count in the XCPOnCAN case.
            currentControlBox = oComm.ControlBoxes[iDeviceCount];
            currentControlBox.InitSerialInterface();
          }
        }

        if(iRetVal == ECommunicationError.OK)
        {
          // Entering the bootloader is needed only when no bootloaders were found on the bus.
          // EnterBootloader is retried once after 100 ms, and it is an error only if Connect
          // succeeded and both attempts failed.
          if(!bMultiFlashingSupportPresent)
          {
            oerr = currentControlBox.Connect();

            if(oerr.IsError)
            {
              forceAccessoryFlashing = true;
            }

            invokeInfoUpdate(String.Format("Enter Bootloader (Device: {0})...", cntConnectedLoop+1));
            invokePercentageUpdate(0);
            ShowAndLogDebugMessage("Now entering Bootloader -> Destroys FW", EDebugLevel.VERBOSE);
            oerr = currentControlBox.EnterBootloader();

            if(!forceAccessoryFlashing && oerr.IsError)
            {
              Thread.Sleep(100);
              oerr = currentControlBox.EnterBootloader();
            }
            if(!forceAccessoryFlashing && oerr.IsError)
            {
              iRetVal = ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
            }
          }

          ShowAndLogDebugMessage("Enter Bootloader Timing [ms]: " + (Math.Round(DateTime.Now.Subtract(startTime).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);
          startTime = DateTime.Now;
          // Show some patience
          Thread.Sleep(1000);
        }

        if(iRetVal == ECommunicationError.OK)
        {
          IConcreteFlasher currentFlasher = null;
          currentBL = null;

          if(this.oComm == null)
          {
            iRetVal = ECommunicationError.DEVICE_COMMUNICATION_ERROR;
          }
          else
          {
            try
            {
              /// only fetch the bootloaders from the bus if all bootloaders of the current list have been handled
              if(cntConnectedBootloader >= currentCountConnectedBootloader)
              {
                //get all connecting bootloaders from bus
                EBootloaderClasses eBootloaderClasses = (currentControlBox.SupportedBootloader & EBootloaderClasses.ALL_LOGICDRIVE_BOOTLOADER);
                // The control box's supported classes are limited to LOGICdrive bootloaders, or
                // all of them if the box names none. Example: on the first non-multi pass both
                // counters are 0, so 0 >= 0 triggers this lookup.
                if(eBootloaderClasses == EBootloaderClasses.None)
                {
                  eBootloaderClasses = EBootloaderClasses.ALL_LOGICDRIVE_BOOTLOADER;
                }
                eBootloader = oComm.GetConnectedBootloader(eBootloaderClasses, false);
                // The counters are reset only when a bootloader answered. Otherwise they keep
                // their old values, and the bounds check below then reports an error.
                if(eBootloader != EBootloaderClasses.None)
                {
                  cntConnectedBootloader = 0;
                  currentCountConnectedBootloader = oComm.BootloaderList.Count;
                }
              }

              // Reaching the switches below with an OK result means currentBL is not null, because
              // an out-of-range index sets an error here.
              if(cntConnectedBootloader < oComm.BootloaderList.Count)
              {
                currentBL = oComm.BootloaderList[cntConnectedBootloader];
                currentBL.InitSerialInterface();
              }
              else
              {
                iRetVal = ECommunicationError.FLASHING_INV_DEVICE_COUNT_CONNECTED;
              }

              // A bootloader class must match the image's target platform: FM3 with FM3, PIC with
              // PIC, STM8 with STM8. Other classes pass this check and are handled by the next
              // switch.
              if(bCheckHexFileControlboxIdentifier)
              {
                switch(eBootloader)
                {
                case EBootloaderClasses.LD_CAN__FM3:
                    {
                        if( oFlashImageParser.AppInfoHeader.TargetPlatform != ETargetPlatformType.FM3 ) {
                            iRetVal = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                        }
                        break;
                    }
                case EBootloaderClasses.PIC_HSBUS:
                {
                    if( oFlashImageParser.AppInfoHeader.TargetPlatform != ETargetPlatformType.PIC ) {
                        iRetVal = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                    }
                    break;
                }
                case EBootloaderClasses.LD_HSBUS__STM8:
                    {
                        if( oFlashImageParser.AppInfoHeader.TargetPlatform != ETargetPlatformType.STM8 ) {
                            iRetVal = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
                        }
                        break;
                    }
                }

              }
              if(iRetVal == ECommunicationError.OK)
              {
                // For FM3 the flasher wraps the list entry itself. For PIC and STM8 the progress
                // delegates go on currentBL, while the flasher wraps oComm.Bootloader cast to the
                // concrete type. A failed cast throws and ends as FLASHING_GENERAL_ERROR.
                switch(eBootloader)
                {
                case EBootloaderClasses.LD_CAN__FM3:
                    {
                        currentBL.InfoUpdateDelegate = oInfoDelegate;
                        currentBL.PercentageUpdate = oPercentageDelegate;
                        currentFlasher = new LDFlasher((UnknownLDBootloader)currentBL, oFlashImageParser.FlashData);

                        // For LOGICdrive devices, the flasher's supported bootloaders must include
                        // the one named by the image.
                        if((bCheckHexFileControlboxIdentifier) && (!currentFlasher.SupportedBootloader.Contains(oFlashImageParser.FlashData.SupportedBootloader)))
                        {
                            iRetVal = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                        }
                    break;
                    }

                  case EBootloaderClasses.PIC_HSBUS:
                    {
                        currentBL.InfoUpdateDelegate = oInfoDelegate;
                        currentBL.PercentageUpdate = oPercentageDelegate;
                        //will be PIC only in XCP DEVice and PIC
                        currentFlasher = new PICFlasher((PICBootloader)(PICOnCANBootloaderHSBUS)oComm.Bootloader, oFlashImageParser.FlashData);

                        if((bCheckHexFileControlboxIdentifier) && (!currentFlasher.SupportedBootloader.Contains(oFlashImageParser.FlashData.SupportedBootloader)))
                        {
                            iRetVal = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                        }
                    break;
                    }

                  case EBootloaderClasses.LD_HSBUS__STM8:
                    {
                        currentBL.InfoUpdateDelegate = oInfoDelegate;
                        currentBL.PercentageUpdate = oPercentageDelegate;
                        currentFlasher = new LDFlasher((UnknownLDBootloader)(LDOnCANBootloaderPS)oComm.Bootloader, oFlashImageParser.FlashData);

                        if((bCheckHexFileControlboxIdentifier) && (!currentFlasher.SupportedBootloader.Contains(oFlashImageParser.FlashData.SupportedBootloader)))
                        {
                            iRetVal = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                        }
                        break;
                    }
                  // With no recognised bootloader class, a LOGICdrive box that still connects is
                  // reported as a failed bootloader entry, and one that fails to connect as an
                  // unknown device type. Other devices get a flasher chosen by the image's target
                  // platform.
                  case EBootloaderClasses.None:
                  case EBootloaderClasses.Unknown:
                  {
                    if(bCheckHexFileControlboxIdentifier)
                    {
                        if(!currentControlBox.Connect().IsError) { iRetVal = ECommunicationError.BOOTLOADER_ENTERBL_ERROR; }
                        else { iRetVal = ECommunicationError.UNKNOWN_DEVICE_TYPE; }
                    } else
                    {
                      if(oFlashImageParser.AppInfoHeader != null)
                      {
                        switch(oFlashImageParser.AppInfoHeader.TargetPlatform)
                        {
                          case ETargetPlatformType.PIC:
                          {
                            currentBL.InfoUpdateDelegate = oInfoDelegate;
                            currentBL.PercentageUpdate = oPercentageDelegate;
                            currentFlasher = new PICFlasher(currentBL, oFlashImageParser.FlashData);

                            break;
                          }
                          case ETargetPlatformType.FM3:
                          case ETargetPlatformType.STM8:
                          {
                            currentBL.InfoUpdateDelegate = oInfoDelegate;
                            currentBL.PercentageUpdate = oPercentageDelegate;
                            currentFlasher = new LDFlasher(currentBL, oFlashImageParser.FlashData);
                          }
                          break;
                          default:
                          {
                            if(!currentControlBox.Connect().IsError) { iRetVal = ECommunicationError.BOOTLOADER_ENTERBL_ERROR; }
                            else { iRetVal = ECommunicationError.UNKNOWN_DEVICE_TYPE; }
                          }
                          break;
                        }
                      }
                      else
                      {
                        // Without an app info header there is no target platform, so the flasher
                        // type cannot be chosen.
                        iRetVal = ECommunicationError.UNKNOWN_DEVICE_TYPE;
                      }
                    }
                    break;
                  }
                  // Any other bootloader class is rejected outright for LOGICdrive. Otherwise the
                  // same connect test as above picks the error.
                  default:
                    if(bCheckHexFileControlboxIdentifier)
                    {
                      iRetVal = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
                    }
                    else
                    {
                      if(!currentControlBox.Connect().IsError) { iRetVal = ECommunicationError.BOOTLOADER_ENTERBL_ERROR; }
                      else { iRetVal = ECommunicationError.UNKNOWN_DEVICE_TYPE; }
                    }
                    break;
                }

                ShowAndLogDebugMessage("Init Bootloader Timing [ms]: " + (Math.Round(DateTime.Now.Subtract(startTime).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);

                startTime = DateTime.Now;
                if(iRetVal == ECommunicationError.OK)
                {
                  // The flasher receives the bootloader updater, and the threaded flash result
                  // becomes the overall result.
                  currentFlasher.BootloaderUpdater = BootloaderUpdater;

                  iRetVal = FlashFirmwareThreading(currentFlasher);

                  ShowAndLogDebugMessage("Flash FW Timing [ms]: " + (Math.Round(DateTime.Now.Subtract(startTime).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);

                  startTime = DateTime.Now;
                }
              }
            }
            catch(Exception)
            {
              // Any exception in bootloader lookup, the casts, flasher construction or flashing
              // ends the loop with a general error.
              iRetVal = ECommunicationError.FLASHING_GENERAL_ERROR;
            }
          }
        }
      }

      // This is set only after the restart below. It makes the next inter-device wait skip its 10
      // s pause, since the restart already waited 10 s.
      Boolean bIsFirstRun = false;

      // After each bootloader entry is flashed the index moves on. Once the list is used up, all
      // devices are restarted and detected again.
      if(bMultiFlashingSupportPresent)
      {
        cntConnectedBootloader++;

        bMultiFlashingSupportPresent = (cntConnectedBootloader < oComm.BootloaderList.Count);

        if((bMultiFlashingMode) && (!bMultiFlashingSupportPresent))
        {
          // Restart all
          USB2LOGICdrive.SendRestartBroadcast(oComm.SerialPort, USB2LOGICdrive.EUSB2LogicDriveBroadcastRestartCMD.RESTART_ALL_MCDS);
          // Wait for all controlboxes to hop back in our flashing domain
          Thread.Sleep(10000);
          bIsFirstRun = true;

          USB2LOGICdrive.SendSystemWakeUp(oComm.SerialPort);

          detectionSuccess = false;
          oLimitToDeviceClass &= EDeviceClasses.ALL_CAN_DEVICES;
          if(oLimitToDeviceClass == EDeviceClasses.None)
          {
            oLimitToDeviceClass = EDeviceClasses.ALL_CAN_DEVICES;
          }

          eDevice = oComm.GetConnectedDevice(oLimitToDeviceClass, false, out detectionSuccess);

          // After the restart every device is expected to report as a control box. Example: 2
          // boxes plus 3 bootloaders must give 5 boxes, or an address conflict is reported. Then
          // all listed bootloaders must have been handled.
          if(((eDevice != EDevice.None) ? oComm.ControlBoxes.Count : 0) != (totalCountDetected + totalCountConnected))
          {
            iRetVal = ECommunicationError.COMMUNICATION_OR_ADDRESS_CONFLICT_ERROR;
          }
          else if(totalCountConnected != cntConnectedBootloader)
          {
            iRetVal = ECommunicationError.FLASHING_INV_DEVICE_COUNT_CONNECTED;
          }
        }
      }
      else
      {
        // Without pending bootloader entries, each pass consumes one control box.
        iDeviceCount++;
      }

      // A wait between devices happens only after FM3 flashing and only if more work remains. It
      // is skipped right after the restart, is a fixed 10 s while bootloader entries remain, and
      // otherwise uses the current box's reconnect.
      if((iRetVal == ECommunicationError.OK) && (eBootloader == EBootloaderClasses.LD_CAN__FM3))
      {
        if((bMultiFlashingSupportPresent) || (iDeviceCount < totalCountToFlash))
        {
          ShowAndLogDebugMessage("Flash Loop Wait Start Time " + cntConnectedLoop + " Timing [ms]: " + (Math.Round(DateTime.Now.Subtract(startTime).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);

          if(bIsFirstRun)
          {
            bIsFirstRun = false;
          }
          else if(bMultiFlashingSupportPresent)
          {
            Thread.Sleep(10000);
          }
          else if(currentControlBox != null)
          {
            currentControlBox.ReconnectAfterFlashing();
          }

          ShowAndLogDebugMessage("Flash Loop Wait End Time " + cntConnectedLoop + " Timing [ms]: " + (Math.Round(DateTime.Now.Subtract(startTime).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);

          startTime = DateTime.Now;
        }
      }

      // The time logged here is cumulative from the start of the method.
      ShowAndLogDebugMessage("Flash Loop " + cntConnectedLoop + " Timing [ms]: " + (Math.Round(DateTime.Now.Subtract(startLoopTime).TotalMilliseconds)).ToString(), EDebugLevel.INFORMATION);

      cntConnectedLoop++;
    }

      // When more than one device was expected and the class includes XCPOnCAN, all devices are
      // restarted once more at the end.
      if(((totalCountDetected + totalCountConnected) > 1) && ((oLimitToDeviceClass & EDeviceClasses.XCPOnCANDevices) == EDeviceClasses.XCPOnCANDevices))
      {
        USB2LOGICdrive.SendRestartBroadcast(oComm.SerialPort, USB2LOGICdrive.EUSB2LogicDriveBroadcastRestartCMD.RESTART_ALL_MCDS);
      }

      // A run with no passes is treated as a device-count error. Fewer passes than expected
      // devices, for example 4 passes for 2 boxes plus 3 bootloaders, is reported as an address
      // conflict.
      if((cntConnectedLoop == 0) && (iRetVal == ECommunicationError.OK))
      {
        iRetVal = ECommunicationError.FLASHING_INV_DEVICE_COUNT_CONNECTED;
      }
      else if((iRetVal == ECommunicationError.OK) && (cntConnectedLoop < (totalCountDetected + totalCountConnected)))
      {
        iRetVal = ECommunicationError.COMMUNICATION_OR_ADDRESS_CONFLICT_ERROR;
      }

    return iRetVal;
  }

    #endregion

}

}
