/*
 * Shared base for port-specific flashers: it holds the image parser, the communication object, the
 * progress callbacks and the controlbox-identifier flag that derived classes set up before calling
 * FlashFirmware. FlashFirmwareThreading runs a concrete flasher on a separate high-priority thread
 * while the caller keeps the user interface updated. The multicast helpers collect controlboxes
 * and bootloaders that report multicast support, and return empty lists when the serial port is a
 * LOGIClink tunnel wrapper.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using de.lorrezo.BabyLIN;
using System.Threading;
using System.Linq;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.Communication.Base.CB;
using System.ComponentModel;
using GarroVik.Communication.FlashTool.Interfaces;
using System.Runtime.ExceptionServices;

namespace GarroVik.FlashTool.PortTypeFlasher
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    abstract internal class SubFlasher
    {
        /// <summary>
        /// Set through FlashImageParser; derived classes read the app header, file path and flash
        /// data from it.
        /// </summary>
        protected IHexFileParser oFlashImageParser;
        protected GarroVik.Communication.Communication oComm;
        /// <summary>
        /// Derived flashers may set this themselves, as the LOGIClink flasher does for BLE images.
        /// </summary>
        protected Boolean bCheckHexFileControlboxIdentifier;

        protected Action<string> oInfoDelegate;
        protected Action<Int32> oPercentageDelegate;
        protected Action<int, int> oDeviceCountUpdate;

        protected const Boolean C_USE_SF_BLE_BETA_BOOTLOADER_UPDATE_FAILS = false;
        protected const Boolean C_FLASH_NOT_DETECTED_LOGICLINK = false;
        private bool bBootloaderUpdater;

        /// <summary>
        /// Function updates the given LOGIClink
        /// </summary>
        /// <param name="oLimitToDeviceClass">Limits the device classes which should be updated</param>
        /// 
        /// <returns>OK if successful, an error code otherwise.</returns>
        abstract internal ECommunicationError FlashFirmware(EDeviceClasses oLimitToDeviceClass);

        internal IHexFileParser FlashImageParser
        {

            get
            {
                return oFlashImageParser;
            }
            set
            {
                oFlashImageParser = value;
            }
        }
        internal Action<string> InfoUpdateDelegate
        {
            get
            {
                return oInfoDelegate;
            }
            set
            {
                oInfoDelegate = value;
            }
        }
        internal Action<Int32> PercentageUpdateDelegate
        {
            get
            {
                return oPercentageDelegate;
            }
            set
            {
                oPercentageDelegate = value;
            }
        }

        internal Boolean CheckHexFileControlboxIdentifier
        {
            get
            {
                return bCheckHexFileControlboxIdentifier;
            }
            set
            {
                bCheckHexFileControlboxIdentifier = value;
            }
        }

        internal GarroVik.Communication.Communication CBCommunicationObject
        {
            get
            {
                return oComm;
            }
            set
            {
                oComm = value;
            }
        }

        internal Action<int, int> DeviceCountUpdate
        {
            get
            {
                return oDeviceCountUpdate;
            }
            set
            {
                oDeviceCountUpdate = value;
            }
        }

        internal bool BootloaderUpdater
        {
            get
            {
                return bBootloaderUpdater;
            }
            set
            {
                bBootloaderUpdater = value;
            }
        }

        public bool MulticastFlashing
        {
            get;set;
        }

        /// <summary>
        /// Runs the info handler synchronously on the calling thread; a null delegate is skipped.
        /// </summary>
        protected void invokeInfoUpdate(string strInfo)
        {
            oInfoDelegate?.Invoke(strInfo);
        }

        protected void invokePercentageUpdate(int iPercentage)
        {
             // BeginInvoke queues the handler asynchronously, so the flashing code does not wait
             // on the percentage display.
             oPercentageDelegate?.BeginInvoke(iPercentage, null, null);
        }

        protected void invokeDeviceCountUpdate(int iActiveDeviceIndex, int iDeviceCount)
        {
            // Also queued asynchronously; the index and count reach the handler unchanged.
            oDeviceCountUpdate?.BeginInvoke(iActiveDeviceIndex,iDeviceCount, null, null);
        }

        /// <summary>
        /// Runs the flasher on a background thread at highest priority and raises the process to
        /// High priority for the duration; the finally block restores the saved priority even when
        /// the flasher throws.
        /// </summary>
        public ECommunicationError FlashFirmwareThreading(IConcreteFlasher oConcreteFlasher)
        {
            ECommunicationError iRetVal = ECommunicationError.OK;
            ThreadPriority selectedThreadPriority = ThreadPriority.Highest;
            ProcessPriorityClass processPriorityClass = ProcessPriorityClass.High;
            Boolean bFlashingFinished = false;
            Thread FlashingThread;
            Exception oFlashException = null;
            int iTimeOutCounter = 0;

            //save current process priority
            ProcessPriorityClass tempProcessPriorityClass = System.Diagnostics.Process.GetCurrentProcess().PriorityClass;

            try
            {
                FlashingThread = new Thread(() =>
                {
                    // An exception thrown here is kept and rethrown on the calling thread after
                    // the polling loop below has ended.
                    try
                    {
                        // Result and exception are written to captured locals that the polling
                        // loop and the code after Join read.
                        iRetVal = FlashFirmwareNonThreading(oConcreteFlasher);
                    }
                    catch (Exception ex)
                    {
                        oFlashException = ex;
                    }
                    finally
                    {
                        bFlashingFinished = true;
                    }
                })
                { IsBackground = true, Priority = selectedThreadPriority, Name = "FlashThread" };
                FlashingThread.Start();

                // Raised only after the thread is started; the saved class is restored in the
                // finally block.
                System.Diagnostics.Process.GetCurrentProcess().PriorityClass = processPriorityClass;

                while (!bFlashingFinished)
                {
                    // Sleep is 100 ms and GUIUpdate runs when the counter is 0, 3, 6 and so on, so
                    // about every 300 ms; resetting the counter to 0 keeps it from growing.
                    if (iTimeOutCounter % 3 == 0)
                    {
                        iTimeOutCounter = 0;
                        GarroVik.Communication.Communication.GUIUpdate();
                    }
                    Thread.Sleep(100);
                    iTimeOutCounter++;
                }
                // Join makes sure the thread has fully ended before its result is read.
                FlashingThread.Join();

                if (oFlashException != null)
                    ExceptionDispatchInfo.Capture(oFlashException).Throw();

                return iRetVal;
            }
            finally
            {
                //set priority to its original order
                System.Diagnostics.Process.GetCurrentProcess().PriorityClass = tempProcessPriorityClass;
            }
        }

        /// <summary>
        /// Same flashing on the calling thread, with no priority change and no user interface
        /// updates.
        /// </summary>
        public ECommunicationError FlashFirmwareNonThreading(IConcreteFlasher oConcreteFlasher)
        {
            return oConcreteFlasher.FlashFirmware();
        }

        /// <summary>
        /// Each ControlBoxXCP is connected and asked for extended bootloader info; only those where
        /// both calls succeed and multicast support is reported are kept, so the Cast only sees
        /// ControlBoxXCP entries.
        /// </summary>
        internal List<ControlBoxXCP> GetMulticastBLSupportedCBDevices()
        {
            if (oComm?.SerialPort is LOGIClink_TunnelWrapper)
                return new List<ControlBoxXCP>();
            else
                return
                    oComm.ControlBoxes.
                        Where((o) =>
                                {
                                    if (o is ControlBoxXCP oCBn)
                                    {
                                        StructBootloaderInfo bLInfo = new StructBootloaderInfo(true);
                                        ControlBoxXCP oControlBox1 = oCBn;
                                        if (!oControlBox1.Connect().IsError &&
                                             !oControlBox1.GetExtendedBootloaderInfo(out bLInfo).IsError)
                                                return bLInfo.MultiCastSupport;
                                    }
                                    return false;
                                }
                              )
                        .Cast<ControlBoxXCP>().ToList();
        }

        /// <summary>
        /// Bootloaders are filtered on the multicast flag in their version info, without any
        /// connection attempt.
        /// </summary>
        internal List<IMulticastBLDevice> GetMulticastBLSupportedBLDevices()
        {
            if (oComm?.SerialPort is LOGIClink_TunnelWrapper)
                return new List<IMulticastBLDevice>();
            else
                return
                    oComm.BootloaderList.
                        Where((o) =>
                                    o.BootloaderVersionInfo.MultiCastSupport
                              )
                        .Cast<IMulticastBLDevice>().ToList();
        }

        internal bool GetMulticastBLSupportedDevices(ref List<GarroVik.Communication.Base.CB.ControlBoxXCP> lstMulticastControlbox, ref List<GarroVik.Communication.Base.BL.IMulticastBLDevice> lstMulticastBootloader)
        {
            // Fewer than two devices in total can never be a multicast group; both lists are
            // returned empty.
            if ((oComm.ControlBoxes.Count + oComm.BootloaderList.Count) < 2)
            {
                lstMulticastControlbox = new List<ControlBoxXCP>();
                lstMulticastBootloader = new List<IMulticastBLDevice>();
                return false;
            }
            if (oComm?.SerialPort is LOGIClink_TunnelWrapper)
            {
                lstMulticastControlbox = new List<ControlBoxXCP>();
                lstMulticastBootloader = new List<IMulticastBLDevice>();
                return false;
            }
            lstMulticastControlbox = GetMulticastBLSupportedCBDevices();
            lstMulticastBootloader = GetMulticastBLSupportedBLDevices();

            // Example: one controlbox and one bootloader pass the first check, but if only the
            // bootloader reports multicast the combined count is 1 and the result is false.
            return (lstMulticastBootloader.Count + lstMulticastControlbox.Count) >= 2;
        }
    }
}
