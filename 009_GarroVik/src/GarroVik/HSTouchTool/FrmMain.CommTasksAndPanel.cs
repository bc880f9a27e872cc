/*
 * Moves touch-panel parameter images between the form's two button lists and a connected
 * controlbox, checks them, and shows their buttons as rectangles on a drawing panel. The selected
 * tab decides which list is active: tbTouch selects oButtonList and tbTouchUI selects
 * oButtonList_DMUIC. DownloadParameter runs on the form's thread. It checks the active list, sets
 * CBConnectionCheckState to DOWNLOADING_TASK, and pumps messages until the state reads
 * PERFORMING_TASK_FINISHED or a minute passes. Downloading, Verifying and Uploading each hold
 * lockObj and set that finished state in their finally block. The Comm methods are built on one
 * byte-level read, one byte-level write and a connect check. Verification reads the data back and
 * compares it with what was written. The panel methods scale button coordinates by
 * CorrectionX/CorrectionY and link each SButton and its clsDrawRectangle to each other through
 * their Tag properties.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;
using GarroVik.Tools.Utilities;

// UC Controls
using GarroVik.UserControls;
using GarroVik.UserControls.EnhancedDrawingArea;

using GarroVik.ObjectData;

// Communication
using GarroVik.Communication;
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.DataTypes;

using System.Threading.Tasks;

using System.Collections.Generic;

namespace GarroVik.HSTouchTool
{
    /// <summary>
    /// Summary description for FrmMain.
    /// </summary>
    public partial class FrmMain : clsDPIAwarenessForm, EnhancedDrawingArea.IForm
    {
        #region Structur

        //  Related to COM port

        #endregion Structur

        #region Controlbox Functions

        private enCommunicationErrors DownloadParameter()
        {
            // Only LoadParameterFile assigns this before the final return, so it stays OK unless a
            // file load was attempted and reported a failure.
            enCommunicationErrors enError = enCommunicationErrors.OK;

            // Controls stay locked for the whole run, and the finally block unlocks them on every
            // return path, including the early error returns.
            LockUnlockControls(false);

            try
            {
                // The direct GUI reads here assume the form's own thread, as the
                // Application.DoEvents call below does. TOUCH_UI selects the DMUIC list and every
                // other family keeps oButtonList.
                EnDeviceFamily enDeviceType
                    = GetCurrentGUIState();
                SButtonImageAbstract oButtonImage = oButtonList;

                if (enDeviceType == EnDeviceFamily.TOUCH_UI)
                {
                    oButtonImage = oButtonList_DMUIC;
                }

                // Values typed into the GUI are pushed into the button lists first, so the empty
                // check below sees the current edits and not only stored buttons.
                UpdateValuesToButtonListThreadSafe();

                if (!oButtonImage.HasButtonElements)
                {
                    // An empty active list triggers a file load. Its result is kept and acted on
                    // only after the parameter, port and validity checks, so those errors are
                    // reported first.
                    enError = LoadParameterFile();
                }

                // Tab and list are read again after the possible load, so the checks below work on
                // the current list objects rather than the references taken above.
                enDeviceType = GetCurrentGUIState();
                oButtonImage = oButtonList;

                if (enDeviceType == EnDeviceFamily.TOUCH_UI)
                {
                    oButtonImage = oButtonList_DMUIC;
                }

                // Family-specific value checks run before the port is touched. Each failure
                // returns TOOL_ERROR_CHECK_PARAMETER with its own message, and other families skip
                // this step.
                switch (enDeviceType)
                {
                    case EnDeviceFamily.TOUCH:
                        if (!CheckSensitivityParameterThreadSafe())
                        {
                            ShowResults("Error: Wrong sensitivity parameter value", true);

                            return enCommunicationErrors.TOOL_ERROR_CHECK_PARAMETER;
                        }

                        if (!CheckImmunityParameterThreadSafe())
                        {
                            ShowResults("Error: Wrong immunity parameter value", true);

                            return enCommunicationErrors.TOOL_ERROR_CHECK_PARAMETER;
                        }
                        break;

                    case EnDeviceFamily.TOUCH_UI:
                        if (!CheckMinTimeoutsThreadSafe())
                        {
                            ShowResults("Error: Wrong activity timeout parameter value", true);

                            return enCommunicationErrors.TOOL_ERROR_CHECK_PARAMETER;
                        }
                        break;

                    default:
                        break;
                }

                if (!IsCOMPortOpen)
                {
                    ShowResults("Error: COM port closed", true);

                    return enCommunicationErrors.E_COMM_CHANNEL_IS_NOT_OPEN_ERR;
                }

                // One IsValid result covers button types, button count and parameter values, so a
                // single message lists all three causes.
                if (!oButtonImage.IsValid)
                {
                    ShowResults("Error: Wrong button type(s), too many buttons defined or invalid parameter value(s)", true);

                    return enCommunicationErrors.TOOL_ERROR_CHECK_PARAMETER;
                }

                // A cancelled file load returns quietly with no message, unlike the other load
                // errors below.
                if (enError == enCommunicationErrors.USER_CANCEL)
                {
                    return enError;
                }

                if (enError != enCommunicationErrors.OK)
                {
                    ShowResults("Error: " + enError.ToString(), true);

                    return enError;
                }

                // A list that is still empty after a successful or skipped load is reported as
                // TOOL_NO_PARAMETER instead of sending nothing.
                if (!oButtonImage.HasButtonElements)
                {
                    enError = enCommunicationErrors.TOOL_NO_PARAMETER;

                    ShowResults("Error: " + enError.ToString(), true);

                    return enError;
                }

                ShowResults("Downloading Parameter...");
                this.epbProgress._AutoProgress = true;

                // The alive wait comes before the state change. Setting DOWNLOADING_TASK is the
                // hand-off, and Downloading ends it by writing PERFORMING_TASK_FINISHED in its
                // finally block.
                Wait4IsAlive();
                CBConnectionCheckState = EnThreadState.DOWNLOADING_TASK;

                // The deadline is fixed once: a wait that starts at time t stops at t plus 60
                // seconds. DateTime.CompareTo returns 1 only when Now is strictly later.
                DateTime dt = DateTime.Now.AddMinutes(1);
                while (CBConnectionCheckState != EnThreadState.PERFORMING_TASK_FINISHED)
                {
                    // Pumping messages keeps the form responsive and lets Control.Invoke calls
                    // made from another thread, such as the ThreadSafe helpers used by
                    // Downloading, run while this loop waits. The 10 ms sleep limits how often the
                    // shared state is polled.
                    Application.DoEvents();
                    Thread.Sleep(10);

                    if (DateTime.Now.CompareTo(dt) == 1) // DateTime.Now is later than dt
                    {
                        ShowResults("Error: Downloading of Parameter timed out!", true);
                        break;
                    }
                }
            }
            finally
            {
                // The state is reset to FINISHED_TASK even after a timeout or early return, so it
                // is never left at DOWNLOADING_TASK or PERFORMING_TASK_FINISHED for the next run.
                CBConnectionCheckState = EnThreadState.FINISHED_TASK;
                LockUnlockControls(true);
            }

            return enError;
        }

        #endregion Controlbox Functions

        #region COM-GUI Functions

        //  Related to COM port

        public void SwitchGUIThreadSafe(EnDeviceFamily deviceType)
        {
            // Version 0.0.0 is the default for every family except TOUCH_UI. For TOUCH_UI the
            // DMUIC list's StructureVersion is used, which is null if that list is null.
            Version structureVersion = new Version(0, 0, 0);

            if (deviceType == EnDeviceFamily.TOUCH_UI)
            {
                structureVersion = oButtonList_DMUIC?.StructureVersion;
            }

            SwitchGUIThreadSafe(deviceType, structureVersion);
        }

        public void SwitchGUIThreadSafe(EnDeviceFamily deviceType, Version structureVersion)
        {
            try
            {
                // Off the form's thread the switch is marshalled synchronously with Invoke. Any
                // exception from either path is swallowed, so a failed switch leaves the GUI
                // unchanged without a message.
                if (this.InvokeRequired)
                {
                    this.Invoke(new Action<EnDeviceFamily, Version>(SwitchGUI), new object[] { deviceType, structureVersion });
                }
                else if (this != null)
                {
                    SwitchGUI(deviceType, structureVersion);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// A tab is selected only if the tab control contains it. For TOUCH_UI the version combo
        /// changes only when an equal Version is already among its Items; Version equality compares
        /// component values, not references.
        /// </summary>
        private void SwitchGUI(EnDeviceFamily deviceType, Version structureVersion)
        {
            switch (deviceType)
            {
                case EnDeviceFamily.TOUCH:
                    if (etcParameter.Contains(tbTouch))
                    {
                        etcParameter.SelectedTab = tbTouch;
                    }
                    break;

                case EnDeviceFamily.TOUCH_UI:
                    if (etcParameter.Contains(tbTouchUI))
                    {
                        etcParameter.SelectedTab = tbTouchUI;

                        if (cmbParameterStructureVersion.Items.Contains(structureVersion))
                        {
                            cmbParameterStructureVersion.SelectedItem = structureVersion;
                        }
                    }
                    break;

                default:
                    break;
            }
        }

        /// <summary>
        /// When called off the form's thread, the tab state is read through Invoke. An exception
        /// gives the same TOUCH fallback as having no matching tab.
        /// </summary>
        public EnDeviceFamily GetCurrentGUIStateThreadSafe()
        {
            try
            {
                if (this.InvokeRequired)
                {
                    return (EnDeviceFamily)this.Invoke(new Func<EnDeviceFamily>(GetCurrentGUIState));
                }
                else if (this != null)
                {
                    return GetCurrentGUIState();
                }
            }
            catch (Exception)
            { }

            return EnDeviceFamily.TOUCH;
        }

        /// <summary>
        /// tbTouch is tested first. TOUCH is returned when tbTouch is selected, when neither tab is
        /// selected, or when neither tab is present, so only a selected tbTouchUI yields TOUCH_UI.
        /// </summary>
        private EnDeviceFamily GetCurrentGUIState()
        {
            if (etcParameter.Contains(tbTouch) && etcParameter.SelectedTab == tbTouch)
            {
                return EnDeviceFamily.TOUCH;
            }

            if (etcParameter.Contains(tbTouchUI) && etcParameter.SelectedTab == tbTouchUI)
            {
                return EnDeviceFamily.TOUCH_UI;
            }

            return EnDeviceFamily.TOUCH;
        }

        #endregion COM-GUI Functions

        #region COM Functions

        //  Related to COM port

        private enCommunicationErrors CommUploadParameter()
        {
            // Reads the raw image and rebuilds both form lists from it. This is the overload that
            // changes form state; the other overloads only return data.
            enCommunicationErrors enError = enCommunicationErrors.OK;
            byte[] abyImageData = new byte[0];

            enError = CommUploadParameter(ref abyImageData);
            if (enError == enCommunicationErrors.OK)
            {
                // Both lists are replaced by empty instances before parsing, so the previous
                // buttons are gone even if parsing fails below.
                oButtonList = new SButtonImage();
                oButtonList_DMUIC = new SButtonImageDMUI();

                // The controlbox device type, not the selected tab, decides which list type parses
                // the bytes. HSTOUCH uses SButtonImage, and the two UI types use SButtonImageDMUI.
                if (Controlbox.GetDeviceTypeEnum() == EDevice.HSTOUCH)
                {
                    if (enError == enCommunicationErrors.OK)
                    {
                        SButtonImage oButtonListTemp;

                        // The fresh instance is held in a local while the field gets a second
                        // empty instance. The field is therefore empty during the GUI switch and
                        // receives the parsed list only if SetFromByteStream succeeds.
                        oButtonListTemp = oButtonList;

                        oButtonList = new SButtonImage();

                        SwitchGUIThreadSafe(EnDeviceFamily.TOUCH, new Version(0, 0, 0));

                        if (oButtonListTemp.SetFromByteStream(abyImageData))
                        {
                            oButtonList = oButtonListTemp;

                            SetParameterToGUIThreadSafe(EnDeviceFamily.TOUCH);
                        }
                        else
                        {
                            enError = enCommunicationErrors.COM_CB_COMMAND_DATA_ERROR;
                        }
                    }
                }
                else if (Controlbox.GetDeviceTypeEnum() == EDevice.HSTOUCH_UI ||
                         Controlbox.GetDeviceTypeEnum() == EDevice.STOUCHUI_QSPI_FLASH)
                {
                    if (enError == enCommunicationErrors.OK)
                    {
                        SButtonImageDMUI oButtonListTemp;

                        oButtonListTemp = oButtonList_DMUIC;

                        oButtonList_DMUIC = new SButtonImageDMUI();

                        // The version passed here comes from the newly constructed image before
                        // the bytes are parsed into it.
                        SwitchGUIThreadSafe(EnDeviceFamily.TOUCH_UI, oButtonListTemp.StructureVersion);

                        if (oButtonListTemp.SetFromByteStream(abyImageData))
                        {
                            oButtonList_DMUIC = oButtonListTemp;

                            SetParameterToGUIThreadSafe(EnDeviceFamily.TOUCH_UI);
                        }
                        else
                        {
                            enError = enCommunicationErrors.COM_CB_COMMAND_DATA_ERROR;
                        }
                    }
                }
                else if (enError == enCommunicationErrors.OK)
                {
                    // A successful read from any other device type ends as
                    // COM_CB_DEVICE_TYPE_ERROR, and the lists stay empty.
                    enError = enCommunicationErrors.COM_CB_DEVICE_TYPE_ERROR;
                }
            }

            if (enError != enCommunicationErrors.OK)
            {
                // On any failure, including a failed read, both lists end with no buttons.
                oButtonList.ClearButtons();
                oButtonList_DMUIC?.ClearButtons();
            }

            return enError;
        }

        /// <summary>
        /// Same read as the byte overload, rendered as a hex string by clsConvert. A failed read
        /// yields an empty string, so callers always get a non-null value.
        /// </summary>
        private enCommunicationErrors CommUploadParameter(ref string sHSTouchParameter)
        {
            enCommunicationErrors enError = enCommunicationErrors.OK;
            byte[] abyImageData = new byte[0];

            enError = CommUploadParameter(ref abyImageData);
            if (enError == enCommunicationErrors.OK)
            {
                sHSTouchParameter = clsConvert.convertBytesToHexString(abyImageData);

                return enError;
            }
            else
            {
                sHSTouchParameter = "";

                return enError;
            }
        }

        /// <summary>
        /// Returns true when the controlbox answers and is of an accepted type. A box that does not
        /// answer is initialised, and only HSTOUCH, STOUCHUI_QSPI_FLASH, HSTOUCH_UI, SWIPE or
        /// SWIPE_QSPI_FLASH is then accepted after a fast alive check. A box already alive is
        /// accepted for those five types or any of the three COMET_ALIVE_COUNTER types.
        /// </summary>
        private Boolean CommConnect()
        {
            Boolean blnConnectionOK = false;
            EDevice enDeviceFound = EDevice.None;
            Boolean blnSuccessful = false;

            // The first check asks IsAlive; after initialisation the fast IsOnline check follows.
            if (CheckCBIsAlive(bFastMode: false) == false)
            {
                // The device found by initialisation is what the branches below test, not
                // Controlbox.GetDeviceTypeEnum.
                enDeviceFound = InitControlbox(EDeviceClasses.DORTERIOHandsetDevices, true, ref blnSuccessful);

                // All three accepting branches work the same way: the connection counts only if
                // the fast alive check succeeds after initialisation.
                if (enDeviceFound == EDevice.HSTOUCH ||
                    enDeviceFound == EDevice.STOUCHUI_QSPI_FLASH)
                {
                    if (CheckCBIsAlive(bFastMode: true))
                    {
                        blnConnectionOK = true;
                    }
                    else
                    {
                        blnConnectionOK = false;
                    }
                }
                else if (enDeviceFound == EDevice.HSTOUCH_UI)
                {
                    if (CheckCBIsAlive(bFastMode: true))
                    {
                        blnConnectionOK = true;
                    }
                    else
                    {
                        blnConnectionOK = false;
                    }
                }
                else if (enDeviceFound == EDevice.SWIPE ||
                         enDeviceFound == EDevice.SWIPE_QSPI_FLASH)
                {
                    if (CheckCBIsAlive(bFastMode: true))
                    {
                        blnConnectionOK = true;
                    }
                    else
                    {
                        blnConnectionOK = false;
                    }
                }
                else
                {
                    blnConnectionOK = false;
                }
            }
            else if (Controlbox.GetDeviceTypeEnum() != EDevice.HSTOUCH &&
                     Controlbox.GetDeviceTypeEnum() != EDevice.STOUCHUI_QSPI_FLASH &&
                     Controlbox.GetDeviceTypeEnum() != EDevice.HSTOUCH_UI &&
                     Controlbox.GetDeviceTypeEnum() != EDevice.SWIPE &&
                     Controlbox.GetDeviceTypeEnum() != EDevice.SWIPE_QSPI_FLASH &&
                     Controlbox.GetDeviceTypeEnum() != EDevice.COMET_ALIVE_COUNTER_QSPI_FLASH &&
                     Controlbox.GetDeviceTypeEnum() != EDevice.COMET_ALIVE_COUNTER &&
                     Controlbox.GetDeviceTypeEnum() != EDevice.COMET_ALIVE_COUNTER_50)
            {
                blnConnectionOK = false;
            }
            else
            {
                blnConnectionOK = true;
            }

            return blnConnectionOK;
        }

        /// <summary>
        /// Parses the uploaded bytes into a new image object and leaves the form's lists untouched.
        /// The out value is null after a read error or an unknown device type. It is non-null but
        /// reported as COM_CB_COMMAND_DATA_ERROR when parsing fails.
        /// </summary>
        private enCommunicationErrors CommUploadParameter(out SButtonImageAbstract oButtonImage)
        {
            enCommunicationErrors enError = enCommunicationErrors.OK;
            byte[] abyImageData = new byte[0];

            oButtonImage = null;

            enError = CommUploadParameter(ref abyImageData);
            if (enError == enCommunicationErrors.OK)
            {
                if (enError == enCommunicationErrors.OK)
                {
                    if (Controlbox.GetDeviceTypeEnum() == EDevice.HSTOUCH)
                    {
                        oButtonImage = new SButtonImage();

                        if (!oButtonImage.SetFromByteStream(abyImageData))
                        {
                            enError = enCommunicationErrors.COM_CB_COMMAND_DATA_ERROR;
                        }
                    }
                    else if (Controlbox.GetDeviceTypeEnum() == EDevice.HSTOUCH_UI ||
                             Controlbox.GetDeviceTypeEnum() == EDevice.STOUCHUI_QSPI_FLASH)
                    {
                        oButtonImage = new SButtonImageDMUI();

                        if (!oButtonImage.SetFromByteStream(abyImageData))
                        {
                            enError = enCommunicationErrors.COM_CB_COMMAND_DATA_ERROR;
                        }
                    }
                    else
                    {
                        enError = enCommunicationErrors.COM_CB_DEVICE_TYPE_ERROR;
                    }
                }
            }

            return enError;
        }

        /// <summary>
        /// Core read used by every upload overload. The buffer size depends on the device:
        /// iMaxDisplayPixel for HSTOUCH, C_MAX_IMAGE_SIZE for the two UI types. Any other type
        /// fails with COM_CB_UNKNOWN_DEVICE before any connect is tried.
        /// </summary>
        private enCommunicationErrors CommUploadParameter(ref byte[] aDataRead)
        {
            enCommunicationErrors enError = enCommunicationErrors.OK;
            SCommunicationError oCommError;
            int iImageMemorySize = iMaxDisplayPixel;

            switch (Controlbox.DeviceType)
            {
                case EDevice.HSTOUCH:
                    iImageMemorySize = iMaxDisplayPixel;
                    break;

                case EDevice.HSTOUCH_UI:
                case EDevice.STOUCHUI_QSPI_FLASH:
                    iImageMemorySize = SButtonImageDMUI.C_MAX_IMAGE_SIZE;
                    break;

                default:
                    enError = enCommunicationErrors.COM_CB_UNKNOWN_DEVICE;
                    break;
            }

            if (enError == enCommunicationErrors.OK)
            {
                // This buffer fixes the length requested from Read; the out argument then replaces
                // it with whatever Read returns.
                aDataRead = new byte[iImageMemorySize];

                if (CommConnect() == true)
                {
                    oCommError = Controlbox.Read(out aDataRead, 0, aDataRead.Length);

                    if (oCommError.IsError)
                    {
                        // After a read error the caller gets a fresh buffer of the full size, not
                        // partially read data.
                        aDataRead = new byte[iImageMemorySize];

                        enError = enCommunicationErrors.COM_ERROR_READ_ERROR;
                    }
                    else
                    {
                        // HSTOUCH data is cut to the length GetParameterImageSizeUsed reports,
                        // while the UI types keep the full size. For example, a 1000-byte read
                        // with 300 bytes in use returns a 300-byte array. The used size must not
                        // exceed the read length, or Array.Copy throws.
                        int iImageSizeUsed  = iImageMemorySize;

                        switch (Controlbox.DeviceType)
                        {
                            case EDevice.HSTOUCH:
                                iImageSizeUsed = GarroVik.Communication.UART.Accessory.HSTOUCH.GetParameterImageSizeUsed(aDataRead);
                                break;

                            case EDevice.HSTOUCH_UI:
                            case EDevice.STOUCHUI_QSPI_FLASH:
                                iImageSizeUsed = iImageMemorySize;
                                break;

                            default:
                                break;
                        }

                        byte[] abyImageSizeUsed = new byte[iImageSizeUsed];
                        Array.Copy(aDataRead, 0, abyImageSizeUsed, 0, iImageSizeUsed);
                        aDataRead = abyImageSizeUsed;
                    }
                }
                else
                {
                    enError = enCommunicationErrors.CONTROLBOX_CONNECT_ERROR;
                }
            }

            return enError;
        }

        private enCommunicationErrors CommDownloadParameter(string sHSTouchParameter)
        {
            // The hex text is turned back into bytes by clsConvert, so the string must be in the
            // form convertBytesToHexString produces.
            return CommDownloadParameter(clsConvert.convertHexStringToBytes(sHSTouchParameter));
        }

        /// <summary>
        /// Connects first and writes the whole array from offset 0. A connect failure is reported
        /// as CONTROLBOX_CONNECT_ERROR and nothing is written.
        /// </summary>
        private enCommunicationErrors CommDownloadParameter(byte[] aDataWrite)
        {
            enCommunicationErrors enError = enCommunicationErrors.OK;
            SCommunicationError oCommError;

            if (CommConnect() == true)
            {
                oCommError = Controlbox.Write(aDataWrite, 0, aDataWrite.Length);
                if (oCommError.IsError)
                {
                    enError = enCommunicationErrors.COM_ERROR_WRITE_ERROR;
                }
            }
            else
            {
                enError = enCommunicationErrors.CONTROLBOX_CONNECT_ERROR;
            }

            return enError;
        }

        private enCommunicationErrors CommVerifyParameter(byte[] aDataVerify)
        {
            return CommVerifyParameter(clsConvert.convertBytesToHexString(aDataVerify));
        }

        /// <summary>
        /// Verifies by reading the device again and comparing hex strings, so length must match as
        /// well as content. For HSTOUCH the read-back length comes from the used-size field; for
        /// the UI types it is the full image size.
        /// </summary>
        private enCommunicationErrors CommVerifyParameter(string sHSTouchParameter)
        {
            enCommunicationErrors enError = enCommunicationErrors.OK;
            string sTempParameter = "";

            enError = CommUploadParameter(ref sTempParameter);

            if (enError == enCommunicationErrors.OK)
            {
                // Both strings come from the same converter, so an ordinal-equal result is
                // expected only for identical bytes.
                if (String.Compare(sHSTouchParameter, sTempParameter) == 0)
                {
                    enError = enCommunicationErrors.OK;
                }
                else
                {
                    enError = enCommunicationErrors.CONTROLBOX_VERIFY_ERROR;
                }
            }
            return enError;
        }

        private enCommunicationErrors CommDownloadAndVerifyParameter(string sHSTouchParameter)
        {
            return CommDownloadAndVerifyParameter(clsConvert.convertHexStringToBytes(sHSTouchParameter));
        }

        /// <summary>
        /// Verification runs only after a successful write, so a write or connect error is returned
        /// as is without a read-back.
        /// </summary>
        private enCommunicationErrors CommDownloadAndVerifyParameter(byte[] aDataWrite)
        {
            enCommunicationErrors enError = enCommunicationErrors.OK;

            enError = CommDownloadParameter(aDataWrite);

            if (enError == enCommunicationErrors.OK)
            {
                enError = CommVerifyParameter(aDataWrite);
            }

            return enError;
        }

        /// <summary>
        /// Checks that the connected controlbox matches the chosen family. TOUCH_UI needs a UI
        /// device type whose ConfigVersion equals structureVersion, and a null structureVersion
        /// fails because Version.CompareTo(null) is 1. TOUCH needs HSTOUCH. Other family values
        /// pass, and a missing controlbox gives COM_CB_WRONG_CB_DEVICE.
        /// </summary>
        private enCommunicationErrors CommDeviceCheck(EnDeviceFamily deviceType, Version structureVersion)
        {
            enCommunicationErrors enError = enCommunicationErrors.OK;

            if (Controlbox != null)
            {
                //  Check the deviceType and structureVersion to the connected CB
                if (deviceType == EnDeviceFamily.TOUCH_UI &&
                    Controlbox.DeviceType != EDevice.HSTOUCH_UI &&
                    Controlbox.DeviceType != EDevice.STOUCHUI_QSPI_FLASH)
                {
                    enError = enCommunicationErrors.COM_CB_DEVICE_ID_ERROR;
                }
                else
                {
                    if (deviceType == EnDeviceFamily.TOUCH_UI &&
                        (Controlbox.DeviceType == EDevice.HSTOUCH_UI ||
                         Controlbox.DeviceType == EDevice.STOUCHUI_QSPI_FLASH))
                    {
                        if (Controlbox.ControlboxVersionInfo.ConfigVersion.CompareTo(structureVersion) != 0)
                        {
                            enError = enCommunicationErrors.COM_CB_CONFIG_VERSION_ERROR;
                        }
                    }

                    if (deviceType == EnDeviceFamily.TOUCH &&
                        Controlbox.DeviceType != EDevice.HSTOUCH)
                    {
                        enError = enCommunicationErrors.COM_CB_DEVICE_ID_ERROR;
                    }
                }
            }
            else
            {
                enError = enCommunicationErrors.COM_CB_WRONG_CB_DEVICE;
            }

            return enError;
        }

        #endregion COM Functions

        #region Task Functions

        private void Downloading()
        {
            enCommunicationErrors enError = enCommunicationErrors.OK;

            try
            {
                // The lock is taken inside the try, so the early return on a closed port still
                // reaches the finally block that signals PERFORMING_TASK_FINISHED and releases
                // lockObj.
                Monitor.Enter(lockObj);

                if (!IsCOMPortOpen)
                {
                    ShowResults("COM Port Closed!", true);
                    return;
                }

                try
                {
                    ShowResults("Downloading Parameter...");
                    this.epbProgress._AutoProgress = true;
                    // GUI values are pushed to the lists through the thread-safe path, because
                    // this task may run off the form's thread.
                    UpdateValuesToButtonListThreadSafe();

                    EnDeviceFamily enDeviceType
                        = GetCurrentGUIStateThreadSafe();
                    SButtonImageAbstract oButtonImage = oButtonList;

                    if (enDeviceType == EnDeviceFamily.TOUCH_UI)
                    {
                        oButtonImage = oButtonList_DMUIC;
                    }

                    // The device and structure version are checked before anything is written, so
                    // a mismatched controlbox is never overwritten.
                    enError = CommDeviceCheck(enDeviceType, oButtonImage.StructureVersion);
                    if (enError == enCommunicationErrors.OK)
                    {
                        // Export produces the bytes that are written and then compared against the
                        // read-back.
                        enError = CommDownloadAndVerifyParameter(oButtonImage.Export());
                    }
                }
                catch (Exception)
                {
                    // Any exception during the transfer is turned into COM_ERROR_EXCEPTION and
                    // reported through the normal error message below.
                    enError = enCommunicationErrors.COM_ERROR_EXCEPTION;
                }

                this.epbProgress._AutoProgress = false;

                if (enError == enCommunicationErrors.OK)
                {
                    ShowResults("Finished Downloading Parameter Successfully!", false);
                }
                else
                {
                    ShowResults("Error: " + enError.ToString(), true);
                }
            }
            finally
            {
                // This state is what DownloadParameter's wait loop polls, so it must be set on
                // every exit, including the closed-port return.
                CBConnectionCheckState = EnThreadState.PERFORMING_TASK_FINISHED;
                Monitor.Exit(lockObj);
            }
        }

        /// <summary>
        /// Verifies at object level: the controlbox image is parsed into a new object and compared
        /// with the active list using CompareTo, instead of comparing raw bytes.
        /// </summary>
        private void Verifying()
        {

            try
            {
                Monitor.Enter(lockObj);
                if (!IsCOMPortOpen)
                {
                    ShowResults("COM Port Closed!", true);
                    return;
                }

                ShowResults("Verifying Parameter...");
                this.epbProgress._AutoProgress = true;
                UpdateValuesToButtonListThreadSafe();

                EnDeviceFamily enDeviceType
                    = GetCurrentGUIStateThreadSafe();
                SButtonImageAbstract oButtonImage = oButtonList;

                if (enDeviceType == EnDeviceFamily.TOUCH_UI)
                {
                    oButtonImage = oButtonList_DMUIC;
                }

                enCommunicationErrors enError
                    = CommDeviceCheck(enDeviceType, oButtonImage.StructureVersion);

                if (enError == enCommunicationErrors.OK)
                {
                    // The uploaded image is parsed according to the controlbox device type,
                    // independent of the selected tab.
                    enError = CommUploadParameter(out SButtonImageAbstract oButtonImageOnCB);

                    this.epbProgress._AutoProgress = false;

                    if (enError == enCommunicationErrors.OK)
                    {
                        // The device check is repeated after the read. The upload connects again
                        // and may initialise the controlbox, which can change its reported type or
                        // version.
                        enError
                            = CommDeviceCheck(enDeviceType, oButtonImage.StructureVersion);

                        if (enError == enCommunicationErrors.OK)
                        {
                            // A null uploaded image means no parameter could be built and is
                            // reported as TOOL_NO_PARAMETER.
                            if (oButtonImageOnCB != null)
                            {
                                if (oButtonImage.CompareTo(oButtonImageOnCB) != 0)
                                {
                                    enError = enCommunicationErrors.CONTROLBOX_VERIFY_ERROR;
                                }
                            }
                            else
                            {
                                enError = enCommunicationErrors.TOOL_NO_PARAMETER;
                            }
                        }

                        if (enError == enCommunicationErrors.OK)
                        {
                            ShowResults("Finished Verifying Parameter Successfully!", false);
                        }
                        else
                        {
                            ShowResults("Error: " + enError.ToString(), true);
                        }
                    }
                    else
                    {
                        ShowResults("Error: " + enError.ToString(), true);
                    }
                }
                else
                {
                    // When the first device check fails, the message names
                    // COM_CB_CONFIG_VERSION_ERROR, whatever code that check returned.
                    ShowResults("Error: " + enCommunicationErrors.COM_CB_CONFIG_VERSION_ERROR.ToString(), true);
                }
            }
            catch
            {
                ShowResults("Error: " + enCommunicationErrors.COM_ERROR_EXCEPTION.ToString(), true);
            }
            finally
            {
                CBConnectionCheckState = EnThreadState.PERFORMING_TASK_FINISHED;
                // Progress is stopped in the finally block too, because an exception can skip the
                // earlier reset.
                this.epbProgress._AutoProgress = false;
                Monitor.Exit(lockObj);
            }
        }

        private void Uploading()
        {

            try
            {
                Monitor.Enter(lockObj);
                if (!IsCOMPortOpen)
                {
                    ShowResults("COM Port Closed!", true);
                    return;
                }
                ShowResults("Uploading Parameter...");
                this.epbProgress._AutoProgress = true;

                // The family is taken from the device before the upload. It is applied again after
                // a successful upload, on top of the switch CommUploadParameter already made.
                EDevice enDeviceFound = Controlbox.GetDeviceTypeEnum();
                EnDeviceFamily deviceType = GetDeviceFamily(enDeviceFound);

                enCommunicationErrors enError = CommUploadParameter();

                if (enError != enCommunicationErrors.OK)
                {
                    // On failure the panel is cleared, matching the emptied button lists.
                    ClearButtonsPanelThreadSafe();
                }
                this.epbProgress._AutoProgress = false;

                if (enError == enCommunicationErrors.OK)
                {
                    SwitchGUIThreadSafe(deviceType);
                    SetParameterToGUIThreadSafe(deviceType);
                    ShowResults("Finished Uploading Parameter Successfully!", false);
                }
                else
                {
                    ShowResults("Error: " + enError.ToString(), true);
                }
            }
            finally
            {
                CBConnectionCheckState = EnThreadState.PERFORMING_TASK_FINISHED;
                Monitor.Exit(lockObj);
            }
        }
        #endregion Task Functions

        #region Panel Functions

        //  Related to the Panel

        /// <summary>
        /// Switches to unknown function.
        /// </summary>
        /// <param name="oDrawingObject"></param>
        private void SetButtonUnknown(clsDrawObject oDrawingObject)
        {
            // UNKNOWN is selected in the function combo, and the combo is repainted at once before
            // the coordinate fields are filled.
            this.cmbFunctionSelector.SelectedItem = EnKey.UNKNOWN;
            this.cmbFunctionSelector.Invalidate();
            this.cmbFunctionSelector.Refresh();

            SetButton(oDrawingObject);
        }

        private void SetButtonKey(SButton oButton)
        {
            this.cmbFunctionSelector.SelectedItem = oButton.Key;
            this.cmbFunctionSelector.Invalidate();
            this.cmbFunctionSelector.Refresh();

            SetButton(oButton);
        }

        /// <summary>
        /// Fills the four corner fields from button coordinates, then normalises X and Y. This is
        /// the mirror of the draw-object overload, which fills position and size and calls the
        /// WidthX/HeightY variants.
        /// </summary>
        private void SetButton(SButton oButton)
        {
            try
            {
                this.etbTopLeftX1.Text = oButton.X1.ToString();
                this.etbTopLeftY1.Text = oButton.Y1.ToString();
                this.etbBottomRightX2.Text = oButton.X2.ToString();
                this.etbBottomRightY2.Text = oButton.Y2.ToString();

                NormalizeXWidth();
                NormalizeYHeight();
                RefreshButtons();
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Switches to button function read from drawing object.
        /// </summary>
        /// <param name="oDrawingObject"></param>
        private void SetButtonKey(clsDrawObject oDrawingObject)
        {
            // A non-null Tag is cast to SButton, so a Tag of any other type throws
            // InvalidCastException here. A null Tag selects UNKNOWN.
            if (oDrawingObject.Tag != null)
            {
                this.cmbFunctionSelector.SelectedItem = ((SButton)oDrawingObject.Tag).Key;
            }
            else
            {
                this.cmbFunctionSelector.SelectedItem = EnKey.UNKNOWN;
            }
            this.cmbFunctionSelector.Invalidate();
            this.cmbFunctionSelector.Refresh();

            SetButton(oDrawingObject);
        }

        /// <summary>
        /// Sets input filed values from drawing object.
        /// </summary>
        /// <param name="oDrawingObject"></param>
        private void SetButton(clsDrawObject oDrawingObject)
        {
            // Converts panel pixels back to button units by dividing by the correction factors.
            // For example, Left 150 with CorrectionX 1.5 gives X1 100. Math.Round uses banker's
            // rounding, so 2.5 becomes 2.
            double dblCorrectionX, dblCorrectionY;

            try
            {
                dblCorrectionX = CorrectionX;
                dblCorrectionY = CorrectionY;

                this.etbTopLeftX1.Text = Math.Round(oDrawingObject.Left / dblCorrectionX, 0).ToString();
                this.etbTopLeftY1.Text = Math.Round(oDrawingObject.Top / dblCorrectionY, 0).ToString();
                this.etbWidth.Text = Math.Round(oDrawingObject.Width / dblCorrectionX, 0).ToString();
                this.etbHeight.Text = Math.Round(oDrawingObject.Height / dblCorrectionY, 0).ToString();

                NormalizeWidthX();
                NormalizeHeightY();
                RefreshButtons();
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Forces an immediate repaint of the six coordinate fields rather than waiting for the
        /// next paint message.
        /// </summary>
        private void RefreshButtons()
        {
            this.etbTopLeftX1.Refresh();
            this.etbTopLeftY1.Refresh();
            this.etbBottomRightX2.Refresh();
            this.etbBottomRightY2.Refresh();
            this.etbWidth.Refresh();
            this.etbHeight.Refresh();
        }

        //  ******************************************************************	
        private void RemoveObjectUnderModification()
        {
            // Removes the tracked object from the drawing area and drops the reference, so the
            // next edit starts with no object under modification.
            this.enhDrawingArea.RemoveObject(CurrentObjectUnderModification);
            CurrentObjectUnderModification = null;
        }

        //  ******************************************************************	
        private void RemoveObjectUnderModification(clsDrawObject oDrawingObject)
        {
            // The tracked object is removed only when it differs from the given one, so the object
            // being edited survives.
            if (CurrentObjectUnderModification != oDrawingObject)
            {
                this.enhDrawingArea.RemoveObject(CurrentObjectUnderModification);
                CurrentObjectUnderModification = null;
            }
        }

        //  ******************************************************************	
        private void SelectObjectPanel(clsDrawObject o)
        {
            this.enhDrawingArea.SelectObject(o);
        }

        /// <summary>
        /// Draws all parameter buttons on panel 
        /// </summary>
        private void FillPanel()
        {
            // Rebuilds the panel from the active list. Buttons without a Tag first get a rectangle
            // created and linked; the others reuse their existing Tag. Every drawn object is then
            // unselected.
            ClearPanel();

            EnDeviceFamily enDeviceType
                = GetCurrentGUIState();
            SButtonImageAbstract oButtonImage = oButtonList;

            if (enDeviceType == EnDeviceFamily.TOUCH_UI)
            {
                oButtonImage = oButtonList_DMUIC;
            }

            try
            {
                if (oButtonImage.HasButtonElements)
                {
                    foreach (var oButtonListElement in oButtonImage.ButtonDictionary)
                    {
                        foreach (SButton oButton in oButtonListElement.Value)
                        {
                            if (oButton.Tag == null)
                            {
                                DrawObjectPanel(SetObjectButtonTag(oButton));
                            }
                            else
                            {
                                DrawObjectPanel(oButton);
                            }
                        }
                    }
                }
                UnSelectAllObjectsPanel();
            }
            catch (Exception)
            {
                // Any exception while drawing is shown as a general error; the objects added
                // before it stay on the panel.
                ShowResults("General Error", true);
            }
        }

        //  ******************************************************************	
        /// <summary>
        /// Sets activ tool into DRAW BUTTON MODE  
        /// </summary>
        private void DrawButtonToolPanel()
        {
            // Rectangle is the tool the drawing area uses to add new button rectangles.
            this.enhDrawingArea.ActiveTool = EnhancedDrawingArea.DrawToolType.Rectangle;
        }

        //  ******************************************************************	
        /// <summary>
        /// Sets activ tool into SELECT MODE
        /// </summary> 
        private void SelectObjectsToolPanel()
        {
            this.enhDrawingArea.ActiveTool = EnhancedDrawingArea.DrawToolType.Pointer;
        }

        //  ******************************************************************	
        /// <summary>
        /// Unselects all selected objects on panel.
        /// </summary>
        private void UnSelectAllObjectsPanel()
        {
            this.enhDrawingArea.UnSelectAllObjects();
        }

        //  ******************************************************************	
        /// <summary>
        /// Selects all draw objects on panel.
        /// </summary>
        private void SelectAllObjectsPanel()
        {
            this.enhDrawingArea.SelectAllObjects();
        }

        //  ******************************************************************	
        /// <summary>
        /// Moves the selected draw objects to the front.
        /// </summary>
        private void MoveToFrontSelectedObjectsPanel()
        {
            this.enhDrawingArea.MoveSelectedObjectsToFront();
        }

        //  ******************************************************************	
        /// <summary>
        /// Moves the selected draw objects to the back.
        /// </summary>
        private void MoveToBackSelectedObjectsPanel()
        {
            this.enhDrawingArea.MoveSelectedObjectsToBack();
        }

        //  ******************************************************************	
        /// <summary>
        /// Deletes the selected object from panel.
        /// </summary>
        private void RemoveSelectedObjectPanel()
        {
            this.enhDrawingArea.RemoveSelectedObject();
        }

        //  ******************************************************************	
        /// <summary>
        /// Returns the selected draw objects on panel.
        /// </summary>
        private IEnumerable<clsDrawObject> GetSelectedObjectsPanel()
        {
            // Returns the drawing area's own enumeration of the selected objects.
            return enhDrawingArea.GetSelectedObjects();
        }

        //  ******************************************************************	
        /// <summary>
        /// PROCESSING: Clears the drawing area of all drawn objects. 
        /// </summary>
        private void ClearPanel()
        {
            enhDrawingArea.ClearAll();
        }

        //  ******************************************************************
        /// <summary>
        /// Draws an new SButton object.
        /// </summary>    
        /// <param name="oNewButton">New button</param>
        private SButton DrawObjectPanel(SButton oNewButton)
        {
            // Only a Tag whose runtime type is a strict subclass of clsDrawObject is added.
            // IsSubclassOf is false for clsDrawObject itself, and a null or other Tag adds
            // nothing.
            if (oNewButton.Tag != null)
            {
                if (oNewButton.Tag.GetType().IsSubclassOf(typeof(clsDrawObject)))
                {
                    enhDrawingArea.AddNewObject((clsDrawObject)oNewButton.Tag);
                }
            }

            return oNewButton;
        }

        //  ******************************************************************
        /// <summary>
        /// Removes an SButton object from the panel.
        /// </summary>    
        /// <param name="oNewButton">Button to remove</param>
        private SButton RemoveObjectPanel(SButton oNewButton)
        {
            // Uses the same subclass rule as DrawObjectPanel, so only objects that could have been
            // drawn are removed.
            if (oNewButton.Tag != null)
            {
                if (oNewButton.Tag.GetType().IsSubclassOf(typeof(clsDrawObject)))
                {
                    enhDrawingArea.RemoveObject((clsDrawObject)oNewButton.Tag);
                }
            }

            return oNewButton;
        }

        //  ******************************************************************
        /// <summary>
        /// Fills an new SButton object with all information.
        /// </summary>
        /// <param name="oOldButton">Old button</param>
        /// <param name="oNewButton">New button</param>
        private SButton ModifyObjectPanel(SButton oOldButton, SButton oNewButton)
        {
            // The old rectangle is removed, and the new button always gets a freshly built
            // rectangle, overwriting any Tag it already had.
            RemoveObjectPanel(oOldButton);
            DrawObjectPanel(SetObjectButtonTag(oNewButton));

            return oNewButton;
        }

        //  ******************************************************************	
        private SButton SetObjectButtonTag(SButton oButton)
        {
            int iX, iY;
            int iWidth, iHeigth;
            double dblCorrectionX, dblCorrectionY;

            clsDrawRectangle oRectangle = null;

            dblCorrectionX = CorrectionX;
            dblCorrectionY = CorrectionY;

            // The rectangle origin is the smaller corner coordinate on each axis, scaled by its
            // correction factor. For example, X1 200, X2 50 and CorrectionX 0.5 give iX 25.
            if (oButton.X1 <= oButton.X2)
                iX = (int)Math.Round(oButton.X1 * dblCorrectionX, 0);
            else
                iX = (int)Math.Round(oButton.X2 * dblCorrectionX, 0);
            if (oButton.Y1 <= oButton.Y2)
                iY = (int)Math.Round(oButton.Y1 * dblCorrectionY, 0);
            else
                iY = (int)Math.Round(oButton.Y2 * dblCorrectionY, 0);

            // Size comes from the button's Width and Heigth properties, scaled the same way, and
            // is not derived from the corners here.
            iWidth = (int)Math.Round(oButton.Width * dblCorrectionX, 0);
            iHeigth = (int)Math.Round(oButton.Heigth * dblCorrectionY, 0);

            // Keys listed in FunctionIDCode get a rectangle built with that key's function code;
            // other keys use the constructor without one.
            if (FunctionIDCode.ContainsKey(oButton.Key))
            {
                oRectangle = new clsDrawRectangle(iX, iY, iWidth, iHeigth, FunctionIDCode[oButton.Key], oButton);
            }
            else
            {
                oRectangle = new clsDrawRectangle(iX, iY, iWidth, iHeigth, oButton);
            }

            // Button and rectangle refer to each other, so panel selections can find their SButton
            // and the panel methods can find the rectangle.
            oButton.Tag = oRectangle;
            oRectangle.Tag = oButton;

            return oButton;
        }

        #endregion Panel Functions

        #region Panel Events

        //  Related to the Panel

        //  ******************************************************************	
        /// <summary>
        /// EVENT: Draingarea loads.
        /// </summary>
        private void EnhDrawingArea_Load(object sender, EventArgs e)
        {
            // Initialize the drawing area
            this.enhDrawingArea.Initialize(this);

            // Set drawing color properties
            this.enhDrawingArea.DrawColor = Color.Red;
            this.enhDrawingArea.SelectedColor = Color.Blue;
            this.enhDrawingArea.UnSelectedColor = Color.Black;
            this.enhDrawingArea.UserAddingSelectedColor = Color.Blue;
            this.enhDrawingArea.UserAddingUnSelectedColor = Color.Black;
            // Drawing, selected and unselected objects each use their own pen style, so selection
            // state can be seen on the panel.
            this.enhDrawingArea.DrawingPenType = GarroVik.UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.ORANGE_1PX;
            this.enhDrawingArea.SelectedPenType = GarroVik.UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.RED_4PX__DOT_DOT;
            this.enhDrawingArea.UnSelectedPenType = GarroVik.UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.ORANGE_2PX__DOT;
            this.enhDrawingArea.UserAddingSelectedPenType = GarroVik.UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.ORANGE_1PX;
            this.enhDrawingArea.UserAddingUnSelectedPenType = GarroVik.UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.ORANGE_1PX;
        }

        //  ******************************************************************	
        /// <summary>
        /// If a MouseClick event is recognized within the Panel, set the currently selected draw object to be selected
        /// </summary>
        private void EnhDrawingArea_MouseClick(object sender, MouseEventArgs e)
        {
            // Control.Select activates the drawing area so it takes focus; it does not choose any
            // draw object itself.
            enhDrawingArea.Select();
        }


        //  ******************************************************************
        /// <summary>
        /// Changes to draw button tool.
        /// </summary>
        private void BtnAddPanel_Click(object sender, EventArgs e)
        {
            // New rectangles can be drawn after this; BtnSelectPanel switches back to the pointer
            // tool.
            DrawButtonToolPanel();
        }

        /// <summary>
        /// Changes to select object tool.
        /// </summary>
        private void BtnSelectPanel_Click(object sender, EventArgs e)
        {
            SelectObjectsToolPanel();
        }

        private void Test()
        {
        }

        private void BtnFront_Click(object sender, EventArgs e)
        {
            // Changes only the drawing order of the selected objects on the panel, not their order
            // in the button lists.
            MoveToFrontSelectedObjectsPanel();
        }

        private void BtnBack_Click(object sender, EventArgs e)
        {
            MoveToBackSelectedObjectsPanel();
        }
        #endregion Panel Events
    }
}
