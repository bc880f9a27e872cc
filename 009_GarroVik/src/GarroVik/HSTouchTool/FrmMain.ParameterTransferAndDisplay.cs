/*
 * Handles the main form's commands for saving parameter files, reopening recent files, and sending
 * parameters to or checking them against the connected device, and shows the loaded parameters in
 * the GUI. Each click handler sets IsGUILocked, runs one operation and clears the lock in a
 * finally block, so a second command cannot start while one is running. Upload and verify open
 * with a COM port check and call Wait4IsAlive. They then set CBConnectionCheckState to a task
 * value and poll until other code sets it to PERFORMING_TASK_FINISHED or one minute passes.
 * SetParameterToGUI copies oButtonList or oButtonList_DMUIC into the controls, picking the list by
 * device family.
 */
using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

using System.Runtime.InteropServices;

using GarroVik.Tools;
using GarroVik.UserControls;
using GarroVik.Communication;
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.ObjectData;


namespace GarroVik.HSTouchTool
{
    /// <summary>
    /// main form, contains the main control unit
    /// </summary>
    public partial class FrmMain : clsDPIAwarenessForm, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.IForm
    {
        #region enums


        #endregion
        #region eventHandler

        /// <summary>
        /// save parameter file
        /// </summary>
        /// <param name="sender">object that raised the event</param>
        /// <param name="e">event arguments</param>
        private void SaveMainSubMenuItem_Click(object sender, EventArgs e)
        {
            // Returns at once while another operation holds the lock. The long operations call
            // Application.DoEvents while waiting, so further clicks can arrive during them and
            // must be ignored.
            if (IsGUILocked)
                return;

            try
            {
                // Set before the save and cleared in finally, so the GUI is unlocked even if the
                // save throws.
                this.IsGUILocked = true;

                //* save parameter file
                this.SaveParameterFile();
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }


        /// <summary>
        /// Toolbar twin of SaveAsMainSubMenuItem_Click, with the same lock-guarded call to
        /// SaveAsParameterFile.
        /// </summary>
        private void SaveAsToolStripButton_Click(object sender, EventArgs e)
        {
            // Ignores the click while another operation holds the lock.
            if (IsGUILocked)
                return;

            try
            {
                // Cleared in finally, so an exception in the save dialog cannot leave the GUI
                // locked.
                this.IsGUILocked = true;

                //* save as parameter file
                this.SaveAsParameterFile();
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }

        /// <summary>
        /// Menu twin of SaveAsToolStripButton_Click; both must keep the same guard so neither can
        /// start while the other runs.
        /// </summary>
        private void SaveAsMainSubMenuItem_Click(object sender, EventArgs e)
        {
            // Ignores the click while another operation holds the lock.
            if (IsGUILocked)
                return;

            try
            {
                this.IsGUILocked = true;

                //* save as parameter file
                this.SaveAsParameterFile();
            }
            finally
            {
                // Runs on both normal return and exception, so the lock is always released.
                this.IsGUILocked = false;                
            }
        }

        /// <summary>
        /// load LPT parameter file
        /// </summary>
        /// <param name="sPath">path to lpt file</param>
        /// <param name="sHSTouchParameter">holds the parameter string after a successfully loaded LPT file</param>
        /// <returns>communication errors</returns>
        private enCommunicationErrors LoadLPTParameterFile(string sPath, ref string sHSTouchParameter)
        {
            //* holds Parameterfile status informations
            enCommunicationErrors iErrorCode = enCommunicationErrors.OK;

            //* string containing HSTouch parameter data read from lpt file
            sHSTouchParameter = String.Empty;

            //* loadLPTFile
            iErrorCode = clsFileTypes.loadZipFileToString(ref sHSTouchParameter, sPath, "parameter.txt");

            // The ref string is reset to empty before the read, so callers start from an empty
            // string, and the parameter text is taken from the archive entry named
            // "parameter.txt".
            return iErrorCode;
        }

        /// <summary>
        /// write LPT parameter file
        /// </summary>
        /// <param name="sFileName">path to lpt file</param>
        /// <param name="sHSTouchParameter">holds the parameter string</param>
        /// <returns>communication errors</returns>
        private enCommunicationErrors SaveLPTParameterFile(string sFileName, string sHSTouchParameter)
        {
            // Writes the parameter text into the archive entry "parameter.txt", the same entry
            // LoadLPTParameterFile reads, so a saved file can be loaded again.
            enCommunicationErrors error = clsFileTypes.saveStringToZipFile(sHSTouchParameter, sFileName, "parameter.txt");

            // The path is added to the recent-files list only when the write succeeded, so failed
            // saves leave no entry.
            if (error == enCommunicationErrors.OK)
                oMRU.AddMRUFilePath(sFileName);

            // The error is passed back unchanged, so callers decide whether and how to report it.
            return error;
        }

        #endregion
        #region IForm Members

        /// <summary>
        /// event handler for click on the most recently loaded files
        /// </summary>
        /// <param name="sMRUFilePath">filename</param>
        public void EventMRUFilePathClick(string sMRUFilePath)
        {
            // A recent-file entry whose file no longer exists is dropped from oMRU instead of
            // being opened, so stale entries clean themselves up on click.
            if (File.Exists(sMRUFilePath))
            {
                // load parameter file
                this.LoadParameterFile(sMRUFilePath);
            }
            else
                oMRU.RemoveMRUFilePath(sMRUFilePath);
        }

        /// <summary>
        /// event handler for click on the most recently loaded Flash files
        /// </summary>
        /// <param name="sMRUFilePath">filename</param>
        public void EventMRUFlashFilePathClick(string sMRUFilePath)
        {
            // Uses the separate oFlashMRU list: an existing file is passed to
            // LoadAndParseHexImageFile, while a missing one is only removed from that list.
            if (File.Exists(sMRUFilePath))
            {
                // load file
                this.LoadAndParseHexImageFile(sMRUFilePath);
            }
            else
                oFlashMRU.RemoveMRUFilePath(sMRUFilePath);
        }

        #endregion
        #region eventHandler
        /// <summary>
        /// Toolbar entry for uploading parameters; shares the lock pattern with the menu entry
        /// below.
        /// </summary>
        private void UploadToolStripButton_Click(object sender, EventArgs e)
        {
            // Ignores the click while another operation holds the lock.
            if (IsGUILocked)
                return;

            try
            {
                // Held for the whole upload, including its wait loop of up to one minute.
                IsGUILocked = true;

                //* upload parameter
                this.UploadParameter();
            }
            finally
            {
                // Released in finally, so a failed or timed-out upload still frees the GUI.
                IsGUILocked = false;
            }
        }

        /// <summary>
        /// Menu entry for uploading parameters, same behavior as the toolbar button.
        /// </summary>
        private void UploadMainSubMenuItem_Click(object sender, EventArgs e)
        {
            // Ignores the click while another operation holds the lock.
            if (IsGUILocked)
                return;

            try
            {
                // Held for the whole upload and released in finally.
                IsGUILocked = true;

                //* upload parameter
                this.UploadParameter();
            }
            finally
            {
                IsGUILocked = false;
            }
        }

        /// <summary>
        /// Toolbar entry for verifying the device against the GUI parameters.
        /// </summary>
        private void VerifyStripButton_Click(object sender, EventArgs e)
        {
            // Ignores the click while another operation holds the lock.
            if (IsGUILocked)
                return;

            try
            {
                // Covers VerifyParameter, which may itself open a file dialog and then wait up to
                // one minute.
                IsGUILocked = true;

                //* Verify parameter
                this.VerifyParameter();
            }
            finally
            {
                // Released in finally whatever VerifyParameter returns or throws.
                IsGUILocked = false;
            }
        }

        /// <summary>
        /// Menu entry for verifying; same guard and call as the toolbar button.
        /// </summary>
        private void VerifyStripMenuItem_Click(object sender, EventArgs e)
        {
            // Ignores the click while another operation holds the lock.
            if (IsGUILocked)
                return;

            try
            {
                // Held for the whole verification and released in finally.
                IsGUILocked = true;

                //* Verify parameter
                this.VerifyParameter();
            }
            finally
            {
                IsGUILocked = false;
            }
        }

        /// <summary>
        /// Toolbar entry for downloading parameters from the device.
        /// </summary>
        private void DownloadToolStripButton_Click(object sender, EventArgs e)
        {
            // Ignores the click while another operation holds the lock.
            if (IsGUILocked)
                return;

            try
            {
                // Held while DownloadParameter runs and released in finally.
                IsGUILocked = true;

                //* download parameter
                this.DownloadParameter();
            }
            finally
            {
                // Released even if the download throws.
                IsGUILocked = false;
            }
        }

        /// <summary>
        /// Menu entry for downloading parameters; same guard and call as the toolbar button.
        /// </summary>
        private void DownloadMainSubMenuItem_Click(object sender, EventArgs e)
        {
            // Ignores the click while another operation holds the lock.
            if (IsGUILocked)
                return;

            try
            {
                // Held while DownloadParameter runs and released in finally.
                IsGUILocked = true;

                //* download parameter
                this.DownloadParameter();
            }
            finally
            {
                // Released even if the download throws.
                IsGUILocked = false;
            }
        }

        #endregion
        #region Progammer overloads

        /// <summary>
        /// verify device parameter settings with gui parameter settings 
        /// </summary>
        /// <returns>device settings verified in device successfully</returns>
        private enCommunicationErrors VerifyParameter()
        {
            // Stays OK unless a file load fails or the loaded list is empty; a timeout in the wait
            // loop below only shows a message.
            enCommunicationErrors error = enCommunicationErrors.OK;
            // Controls are disabled for the whole verification; the finally block turns them back
            // on, including after the early returns.
            this.LockUnlockControls(false);

            try
            {
                #region status checking

                // With the port closed, the method returns before any state change; the finally
                // block still resets the thread state and unlocks the controls.
                if (IsCOMPortOpen == false)
                {
                    this.ShowResults("Error: COM port closed", true);
                    return enCommunicationErrors.E_COMM_CHANNEL_IS_NOT_OPEN_ERR;
                }

                // The GUI's current device family decides which button list is checked:
                // oButtonList for TOUCH, oButtonList_DMUIC for TOUCH_UI.
                EnDeviceFamily guiFamily = GetCurrentGUIState();

                // Defaults to the TOUCH list and is replaced only for TOUCH_UI.
                SButtonImageAbstract buttonList = oButtonList;

                if (guiFamily == EnDeviceFamily.TOUCH_UI)
                {
                    // TOUCH_UI parameters live in the separate oButtonList_DMUIC.
                    buttonList = oButtonList_DMUIC;
                }

                // ask for a parameter file if the programm has not loaded one yet
                if (buttonList.HasButtonElements == false)
                {
                    // error is only changed here, so when a list was already loaded it is still OK
                    // at the check below.
                    error = this.LoadParameterFile();
                }

                // The list is chosen again after the possible load, because loading a file can
                // change the GUI family or replace the lists, making the earlier choice stale.
                buttonList = oButtonList;
                if (GetCurrentGUIState() == EnDeviceFamily.TOUCH_UI)
                {
                    // Same family test as above, now against the state after loading.
                    buttonList = oButtonList_DMUIC;
                }

                // A cancelled file dialog ends verification quietly with no error message.
                if (error == enCommunicationErrors.USER_CANCEL)
                {
                    return error;
                }
                else if (error != enCommunicationErrors.OK)
                {
                    // Any other load failure is shown with its enum name and returned.
                    this.ShowResults("Error: " + error.ToString(), true);
                    return error;
                }

                // A file that loaded but produced no buttons for the current family cannot be
                // verified.
                if (buttonList.HasButtonElements == false)
                {
                    // Reported as an incomplete parameter file rather than a load error.
                    error = enCommunicationErrors.ERR_PARAMETERFILE_NOT_COMPLETE;
                    this.ShowResults("Error: " + error.ToString(), true);
                    return error;
                }

                #endregion

                // From here on, the progress bar runs in automatic mode while the device does the
                // work.
                this.ShowResults("Verifying Parameter...");
                this.epbProgress._AutoProgress = true;
                // Waits up to the default 1000 ms for the connection state to reach
                // CONNECTED_ISALIVE; its result is not checked here.
                this.Wait4IsAlive();

                //* start verifying thread
                this.CBConnectionCheckState = EnThreadState.VERIFYING_TASK;


                // Deadline one minute from now; the loop below ends when the state becomes
                // PERFORMING_TASK_FINISHED or the deadline passes.
                DateTime d = DateTime.Now.AddMinutes(1);

                //* wait for finishing thread
                while (this.CBConnectionCheckState != EnThreadState.PERFORMING_TASK_FINISHED)
                {
                    // Keeps the window responsive while polling; the 10 ms sleep keeps the loop
                    // from spinning at full CPU.
                    Application.DoEvents();
                    Thread.Sleep(10);

                    // CompareTo returns 1 only when now is later than the deadline.
                    if (DateTime.Now.CompareTo(d) == 1)
                    {
                        // The timeout is shown to the user but error stays OK, so callers only see
                        // it on screen.
                        this.ShowResults("Error: Verifying of Parameter timed out!", true);
                        break;
                    }
                }
            }
            finally
            {
                // Put into FINISHED_TASK on every exit path, so the state never stays at
                // VERIFYING_TASK after the method returns.
                this.CBConnectionCheckState = EnThreadState.FINISHED_TASK;
                // Re-enables the controls disabled at the start, on every exit path.
                this.LockUnlockControls(true);
            }

            return error;
        }

        /// <summary>
        /// Upload parameter to TC1 Synaptic Board
        /// </summary>
        private enCommunicationErrors UploadParameter()
        {
            // Becomes ERR_NO_OR_UNKNOWN_DEVICE for unsupported devices; a timeout only shows a
            // message.
            enCommunicationErrors error = enCommunicationErrors.OK;
            // Controls are disabled here and re-enabled in finally.
            this.LockUnlockControls(false);

            try
            {
                #region status checking

                // Returns E_COMM_CHANNEL_IS_NOT_OPEN_ERR; the finally block still resets the state
                // and unlocks the controls.
                if (IsCOMPortOpen == false)
                {
                    this.ShowResults("Error: COM port closed", true);
                    return enCommunicationErrors.E_COMM_CHANNEL_IS_NOT_OPEN_ERR;
                }

                #endregion

                // Progress runs in automatic mode until finally or the device check below turns it
                // off.
                this.ShowResults("Uploading Parameter...");
                this.epbProgress._AutoProgress = true;
                // Waits up to 1000 ms for CONNECTED_ISALIVE; the returned error is not used.
                this.Wait4IsAlive();

                // The device type decides whether an upload is attempted at all.
                EDevice device = Controlbox.GetDeviceTypeEnum();
                // Unknown devices and TC0V8 are refused; for example TC1 passes this test and
                // proceeds to the upload.
                if ((device != EDevice.Unknown) && (device != EDevice.TC0V8))
                {
                    //* start uploading thread
                    this.CBConnectionCheckState = EnThreadState.UPLOADING_TASK;

                    // Called after the state is set to UPLOADING_TASK, so whatever watches that
                    // state sees the upload request when NewParameter runs.
                    this.NewParameter();
                    // Lets pending window messages run once before the wait loop starts.
                    Application.DoEvents();

                    // One-minute deadline for the state to reach PERFORMING_TASK_FINISHED.
                    DateTime d = DateTime.Now.AddMinutes(1);

                    //* wait for finishing thread
                    while (this.CBConnectionCheckState != EnThreadState.PERFORMING_TASK_FINISHED)
                    {
                        // Pumps messages so the progress bar and status keep updating while
                        // waiting.
                        Application.DoEvents();
                        Thread.Sleep(10);

                        // True once the current time is past the deadline.
                        if (DateTime.Now.CompareTo(d) == 1)
                        {
                            // The timeout is only displayed; error keeps its OK value.
                            this.ShowResults("Error: Uploading of Parameter timed out!", true);
                            break;
                        }
                    }
                }
                else
                {
                    // Automatic progress is stopped because no upload runs.
                    this.epbProgress._AutoProgress = false;
                    // This is the only error value set after the port check.
                    error = enCommunicationErrors.ERR_NO_OR_UNKNOWN_DEVICE;
                    // Shown with the error flag so the user sees why nothing was sent.
                    this.ShowResults("Error: No device detected or device type is unknown!", true);
                }
            }
            finally
            {
                // Reset on every exit path, including the early port-closed return.
                this.CBConnectionCheckState = EnThreadState.FINISHED_TASK;
                // Re-enables the controls on every exit path.
                this.LockUnlockControls(true);
            }

            return error;
        }

        /// <summary>
        /// Maps a device type to the parameter family shown in the GUI: DMUICV3 and DMUICV4 give
        /// TOUCH_UI; TC1 and every other value, including Unknown, give TOUCH.
        /// </summary>
        private EnDeviceFamily GetDeviceFamily(GarroVik.Communication.Base.DataTypes.EDevice device)
        {
            switch (device)
            {
                case EDevice.TC1:
                    return EnDeviceFamily.TOUCH;

                case EDevice.DMUICV3:
                case EDevice.DMUICV4:
                    return EnDeviceFamily.TOUCH_UI;

                default:
                    return EnDeviceFamily.TOUCH;
            }
        }

        /// <summary>
        /// Entry point for code that may run off the UI thread: Invoke runs SetParameterToGUI on
        /// the form's thread and blocks until it finishes. Any exception from either path is caught
        /// and discarded, so callers get no error signal.
        /// </summary>
        public void SetParameterToGUIThreadSafe(EnDeviceFamily deviceType)
        {
            try
            {
                if (InvokeRequired)
                {
                    Invoke(new Action<EnDeviceFamily>(SetParameterToGUI), deviceType);
                }
                else if(this != null)
                {
                    SetParameterToGUI(deviceType);
                }
            }
            catch (Exception)
            {}
        }

        /// <summary>
        /// Fills the controls from the button list of the given family. A filled list is copied
        /// field by field; an empty one resets the controls to defaults. For TOUCH_UI an empty list
        /// also shows a parsing error. Values not handled here stay as they were.
        /// </summary>
        private void SetParameterToGUI(EnDeviceFamily deviceType)
        {
            // TOUCH reads from oButtonList; TOUCH_UI below reads from oButtonList_DMUIC.
            if (deviceType == EnDeviceFamily.TOUCH)
            {
                //* show parameters in gui
                if (oButtonList.HasButtonElements)
                {
                    // Radio buttons come from the list's own DeviceType, not from the family
                    // argument.
                    this.SetCheckStateRadioButtons(oButtonList.DeviceType);

                    this.FillListView(EnDeviceFamily.TOUCH);

                    // Sensitivity values are shown with their default ToString formatting.
                    etbSelfTouchThresh.Text = oButtonList.SelfTouchThresh.ToString();
                    etbSelfScanTime.Text = oButtonList.SelfScanTime.ToString();
                    etbMutTouchThresh.Text = oButtonList.MutTouchThresh.ToString();
                    etbMutScanTime.Text = oButtonList.MutScanTime.ToString();

                    // Files without immunity data leave these controls at the defaults set by
                    // InitImmunityParameter instead of showing old values.
                    if (oButtonList.HasImmunityParameter)
                    {
                        etbSendKeyDelay.Text = oButtonList.ImmunityParameter.SendKeyDelay.ToString();
                        etbSendKeyDelayHighNoise.Text = oButtonList.ImmunityParameter.SendKeyDelayHighNoise.ToString();
                        etbKeyDetectionDelay.Text = oButtonList.ImmunityParameter.KeyDetectionDelay.ToString();
                        etbKeyHistory.Text = oButtonList.ImmunityParameter.KeyHistory.ToString();
                        etbSelfTouchNoiseThreshLow.Text = oButtonList.ImmunityParameter.SelfTouchNoiseThreshLow.ToString();
                        etbSelfTouchNoiseThreshHigh.Text = oButtonList.ImmunityParameter.SelfTouchNoiseThreshHigh.ToString();
                        etbSelfTouchNoiseThreshBlock.Text = oButtonList.ImmunityParameter.SelfTouchNoiseThreshBlock.ToString();
                    }
                    else
                        this.InitImmunityParameter();
                }
                else
                {
                    //* show parameters in gui
                    this.ClearButtonsPanel();

                    // With no button list loaded, both parameter groups go back to their defaults.
                    this.InitImmunityParameter();
                    this.InitSensitivityParameter();
                }
            }

            else if (deviceType == EnDeviceFamily.TOUCH_UI)
            {
                //* show parameters in gui
                if (oButtonList_DMUIC.HasButtonElements)
                {
                    // Keeps the list's GestureArea in lstGestureAreaList; FillGestureAreaListView
                    // below is called after it is set.
                    this.lstGestureAreaList = oButtonList_DMUIC.GestureArea;
                    // LIN radio buttons follow the device type stored in the DMUIC list.
                    this.SetCheckStateLINRadioButtons(oButtonList_DMUIC.DeviceType);

                    this.FillListView(EnDeviceFamily.TOUCH_UI);

                    etbActivityTimeoutBOOT.Text = oButtonList_DMUIC.ActivityTimeout.Boot.ToString();
                    etbActivityTimeoutKEYPRESSED.Text = oButtonList_DMUIC.ActivityTimeout.KeyPressed.ToString();
                    etbActivityTimeoutUART_LIN_COMM.Text = oButtonList_DMUIC.ActivityTimeout.UART_LIN_Comm.ToString();
                    etbActivityTimeoutAWAKEN_LIN.Text = oButtonList_DMUIC.ActivityTimeout.Awaken_LIN.ToString();
                    etbActivityTimeoutAWAKEN_UART.Text = oButtonList_DMUIC.ActivityTimeout.Awaken_UART.ToString();
                    etbActivityTimeoutCAPSENSE.Text = oButtonList_DMUIC.ActivityTimeout.CapSense.ToString();
                    etbActivityTimeoutSHOWING_UI.Text = oButtonList_DMUIC.ActivityTimeout.ShowingUI.ToString();

                    etbKeyboardTimeoutMultiClick.Text = oButtonList_DMUIC.KeyboardTimeout.MultiClick.ToString();
                    etbKeyboardTimeoutLongClick.Text = oButtonList_DMUIC.KeyboardTimeout.LongClick.ToString();
                    etbKeyboardTimeoutTouchHovering.Text = oButtonList_DMUIC.KeyboardTimeout.TouchHovering.ToString();
                    etbKeyboardTimeoutMicroswitchTouchAllowed.Text = oButtonList_DMUIC.KeyboardTimeout.MicroSwitchTouchAllowed.ToString();

                    etbVirtualSKeyTimeout.Text = oButtonList_DMUIC.VirtualSKeyTimeout.ToString();
                    etbVirtualEnduranceKeyTimeout.Text = oButtonList_DMUIC.VirtualEnduranceKeyTimeout.ToString();
                    etbLedInitialIntensity.Text = oButtonList_DMUIC.LedInitialIntensity.ToString();
                    etbLedIntensityPercentage.Text = oButtonList_DMUIC.LEDIntensityInPercent.ToString();
                    etblblLedIntensityPercentageBoosted.Text = oButtonList_DMUIC.LEDIntensityBoostInPercent.ToString();

                    etbNoiseThresholdWidget0_750kHz.Text = oButtonList_DMUIC.NoiseThreshold.Widget0Big_750kHz.ToString();
                    etbNoiseThresholdWidget0_1000kHz.Text = oButtonList_DMUIC.NoiseThreshold.Widget0Big_1000kHz.ToString();
                    etbNoiseThresholdWidget1_750kHz.Text = oButtonList_DMUIC.NoiseThreshold.Widget1Small_750kHz.ToString();
                    etbNoiseThresholdWidget1_1000kHz.Text = oButtonList_DMUIC.NoiseThreshold.Widget1Small_1000kHz.ToString();

                    etbAboveThresholdHistoryLength.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.AboveThresholdHistoryLength.ToString();
                    etbMinAboveThresholdHistoryBitCnt.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.MinAboveThresholdHistoryBitCnt.ToString();
                    etbAboveThresholdHystHistoryLength.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.AboveThresholdHystHistoryLength.ToString();
                    etbMinAboveThresholdHystBitCnt.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.MinAboveThresholdHystBitCnt.ToString();
                    etbRealStateHistoryLength.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.RealStateHistoryLength.ToString();
                    etbMinRealStateBitCnt.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.MinRealStateBitCnt.ToString();
                    etbReportHistoryLength.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.ReportHistoryLength.ToString();
                    etbMinReportMaskCnt.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.MinReportMaskCnt.ToString();
                    // Checkbox settings are copied straight from the boolean values.
                    cbEmptyAllCapSenseBuffersAfterRelease.Checked = oButtonList_DMUIC.CapsenseKeyboardSettings.EmptyAllCapSenseBuffersAfterRelease;
                    cbApplyCorrectionOnlyAboveNoiseThreshold.Checked = oButtonList_DMUIC.CapsenseKeyboardSettings.ApplyCorrectionOnlyAboveNoiseThreshold;
                    etbLockStartCollectingCycle.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.LockStartCollectingCycle.ToString();
                    etbLockCollectingDurationCycle.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.LockCollectingDurationCycle.ToString();
                    cbDriveBeforeLockSampling.Checked = oButtonList_DMUIC.CapsenseKeyboardSettings.DriveBeforeLockSampling;
                    cbDriveDuringLockSampling.Checked = oButtonList_DMUIC.CapsenseKeyboardSettings.DriveDuringLockSampling;
                    etbDriveEvenIfAdditionalTolerance.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.DriveEvenIfAdditionalTolerance.ToString();
                    etbDriveEvenIfMissingTolerance.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.DriveEvenIfMissingTolerance.ToString();
                    etbNoiseLevelThreshold.Text = oButtonList_DMUIC.CapsenseKeyboardSettings.NoiseLevelThreshold.ToString();
                    // Cast to byte so the text box shows the strategy's number, not its enum name.
                    etbStrategyWhenNoiseAboveThreshold.Text = ((byte)oButtonList_DMUIC.CapsenseKeyboardSettings.StrategyWhenNoiseAboveThreshold).ToString();
                    cbApplyCorrectionFactorWhenHeavyNoise.Checked = oButtonList_DMUIC.CapsenseKeyboardSettings.ApplyCorrectionFactorWhenHeavyNoise;

                    // The two radio buttons are always set to opposite values, so exactly one
                    // shows as checked.
                    rbKeyLockEnabled_TOUCHUI.Checked = oButtonList_DMUIC.KeyLock;
                    rbKeyLockDisabled_TOUCHUI.Checked = !oButtonList_DMUIC.KeyLock;

                    // Copies the correction-factor arrays into the etbCorr0 and etbCorr1 text box
                    // grids.
                    SetCorrectonFactorWidget0();
                    SetCorrectonFactorWidget1();

                    this.FillGestureAreaListView();

                    // Run after all fields are filled, so these three boxes check their new values
                    // and not the previous ones.
                    etbActivityTimeoutUART_LIN_COMM.checkValidity();
                    etbActivityTimeoutAWAKEN_LIN.checkValidity();
                    etbActivityTimeoutAWAKEN_UART.checkValidity();
                }
                else
                {
                    // No DMUIC buttons parsed: the button panel, general values, gesture list and
                    // both correction grids go back to their defaults. The capsense settings are
                    // left as they were.
                    this.ClearButtonsPanel();

                    this.InitGeneralDMUICParameter();
                    this.ClearGestureAreaListView();
                    this.ClearCorrectonFactorWidget0();
                    this.ClearCorrectonFactorWidget1();

                    // Shown with the error flag, since a TOUCH_UI list without buttons comes from
                    // a file that could not be parsed.
                    this.ShowResults("Error: Parameter parsing error!", true);
                }

            }

            // The window title is reset to C_APPTITLE on every call, whatever the family.
            this.Text = C_APPTITLE;
        }

        /// <summary>
        /// Writes the default TOUCH_UI timeout, LED and noise values when useDefaultValues is true,
        /// or "0" in every box when false. For example, true puts 10000 in the boot timeout and
        /// enables key lock; false puts 0 there and selects key lock disabled.
        /// </summary>
        private void InitGeneralDMUICParameter(bool useDefaultValues = true)
        {
            // The LIN radio buttons are still set from the DMUIC list's DeviceType, even when
            // defaults are applied.
            this.SetCheckStateLINRadioButtons(oButtonList_DMUIC.DeviceType);

            etbActivityTimeoutBOOT.Text = (useDefaultValues ? "10000" : "0").ToString();
            etbActivityTimeoutKEYPRESSED.Text = (useDefaultValues ? "3000" : "0").ToString();
            etbActivityTimeoutUART_LIN_COMM.Text = (useDefaultValues ? "100" : "0").ToString();
            etbActivityTimeoutAWAKEN_LIN.Text = (useDefaultValues ? "650" : "0").ToString();
            etbActivityTimeoutAWAKEN_UART.Text = (useDefaultValues ? "21000" : "0").ToString();
            etbActivityTimeoutCAPSENSE.Text = (useDefaultValues ? "100" : "0").ToString();
            etbActivityTimeoutSHOWING_UI.Text = (useDefaultValues ? "4000" : "0").ToString();

            etbKeyboardTimeoutMultiClick.Text = (useDefaultValues ? "350" : "0").ToString();
            etbKeyboardTimeoutLongClick.Text = (useDefaultValues ? "4000" : "0").ToString();
            etbKeyboardTimeoutTouchHovering.Text = (useDefaultValues ? "1000" : "0").ToString();
            etbKeyboardTimeoutMicroswitchTouchAllowed.Text = (useDefaultValues ? "500" : "0").ToString();

            etbVirtualSKeyTimeout.Text = (useDefaultValues ? "4000" : "0").ToString();
            etbVirtualEnduranceKeyTimeout.Text = (useDefaultValues ? "4000" : "0").ToString();
            etbLedInitialIntensity.Text = (useDefaultValues ? "1" : "0").ToString();
            etbLedIntensityPercentage.Text = (useDefaultValues ? "50" : "0").ToString();
            etblblLedIntensityPercentageBoosted.Text = (useDefaultValues ? "75" : "0").ToString();

            etbNoiseThresholdWidget0_750kHz.Text = (useDefaultValues ? "9000" : "0").ToString();
            etbNoiseThresholdWidget0_1000kHz.Text = (useDefaultValues ? "6000" : "0").ToString();
            etbNoiseThresholdWidget1_750kHz.Text = (useDefaultValues ? "10000" : "0").ToString();
            etbNoiseThresholdWidget1_1000kHz.Text = (useDefaultValues ? "6000" : "0").ToString();

            // Key lock is enabled for defaults and disabled when zeroing; the two radio buttons
            // always stay opposite.
            rbKeyLockEnabled_TOUCHUI.Checked = useDefaultValues;
            rbKeyLockDisabled_TOUCHUI.Checked = !useDefaultValues;

        }

        /// <summary>
        /// Resets the capsense keyboard controls to defaults or to zero. cbDriveBeforeLockSampling
        /// is cleared in both modes; the other checkboxes follow useDefaultValues.
        /// </summary>
        private void ClearCapsenseParameter(bool useDefaultValues = true)
        {

            etbAboveThresholdHistoryLength.Text = (useDefaultValues ? "1" : "0").ToString();
            etbMinAboveThresholdHistoryBitCnt.Text = (useDefaultValues ? "1" : "0").ToString();
            etbAboveThresholdHystHistoryLength.Text = (useDefaultValues ? "2" : "0").ToString();
            etbMinAboveThresholdHystBitCnt.Text = (useDefaultValues ? "1" : "0").ToString();
            etbRealStateHistoryLength.Text = (useDefaultValues ? "1" : "0").ToString();
            etbMinRealStateBitCnt.Text = (useDefaultValues ? "1" : "0").ToString();
            etbReportHistoryLength.Text = (useDefaultValues ? "1" : "0").ToString();
            etbMinReportMaskCnt.Text = (useDefaultValues ? "1" : "0").ToString();
            cbEmptyAllCapSenseBuffersAfterRelease.Checked = useDefaultValues;
            cbApplyCorrectionOnlyAboveNoiseThreshold.Checked = useDefaultValues;
            etbLockStartCollectingCycle.Text = (useDefaultValues ? "1" : "0").ToString();
            etbLockCollectingDurationCycle.Text = (useDefaultValues ? "6" : "0").ToString();
            cbDriveBeforeLockSampling.Checked = false;
            cbDriveDuringLockSampling.Checked = useDefaultValues;
            etbDriveEvenIfAdditionalTolerance.Text = (useDefaultValues ? "100" : "0").ToString();
            etbDriveEvenIfMissingTolerance.Text = (useDefaultValues ? "100" : "0").ToString();
            etbNoiseLevelThreshold.Text = (useDefaultValues ? "200000" : "0").ToString();
            // The strategy box holds the numeric value, in the same form SetParameterToGUI writes
            // with its byte cast.
            etbStrategyWhenNoiseAboveThreshold.Text = (useDefaultValues ? "2" : "0").ToString();
            cbApplyCorrectionFactorWhenHeavyNoise.Checked = useDefaultValues;

        }

        /// <summary>
        /// Fills the 3 x 13 grid of text boxes named etbCorr0_row_col, 39 in all: first every cell
        /// gets 64, or 0 when not using defaults. With defaults, the named cells below are then
        /// overwritten.
        /// </summary>
        private void ClearCorrectonFactorWidget0(bool useDefaultValues = true)
        {
            String elementNameOfTextbox = "etbCorr0_{0}_{1}";

            for (int row = 0; row < 3; row++)
            {
                for (int col = 0; col < 13; col++)
                {
                    // Looks up each cell by name in all child controls; row 2, column 5 becomes
                    // "etbCorr0_2_5". Names with no matching control are skipped.
                    Control[] tmpArray = Controls.Find(string.Format(elementNameOfTextbox, row.ToString(), col.ToString()), true);
                    
                    if ( tmpArray != null && tmpArray.Length > 0 )
                    {
                        tmpArray[0].Text = (useDefaultValues ? "64" : "0").ToString();
                    }
                }
            }

            // These cell-specific values are applied after the loop so they replace its uniform
            // 64.
            if (useDefaultValues)
            {
                etbCorr0_0_1.Text = "77";
                etbCorr0_0_2.Text = "77";
                etbCorr0_0_3.Text = "77";

                etbCorr0_1_5.Text = "0";
                etbCorr0_1_6.Text = "0";
                etbCorr0_1_7.Text = "0";

                etbCorr0_2_4.Text = "77";
                etbCorr0_2_5.Text = "109";
                etbCorr0_2_6.Text = "109";
                etbCorr0_2_7.Text = "77";
            }

        }

        /// <summary>
        /// Copies oButtonList_DMUIC.CorrectionFactorsWidget0 into the etbCorr0 grid as decimal
        /// text. Only cells inside both the 3 x 13 grid and the array are written; with a 2 x 10
        /// array, row 2 and columns 10 to 12 keep their old text.
        /// </summary>
        private void SetCorrectonFactorWidget0()
        {

            String elementNameOfTextbox = "etbCorr0_{0}_{1}";
            Byte[,] correctionFactorsWidget0 = oButtonList_DMUIC.CorrectionFactorsWidget0;

            for (int row = 0; row < 3; row++)
            {
                for (int col = 0; col < 13; col++)
                {
                    // Bounds check against the array's actual size, so a smaller array cannot
                    // cause an index error.
                    if (row < correctionFactorsWidget0.GetLength(0) && col < correctionFactorsWidget0.GetLength(1))
                    {
                        // Cell name built as in ClearCorrectonFactorWidget0, for example
                        // "etbCorr0_1_4".
                        Control[] tmpArray = Controls.Find(string.Format(elementNameOfTextbox, row.ToString(), col.ToString()), true);

                        if (tmpArray != null && tmpArray.Length > 0)
                        {
                            tmpArray[0].Text = correctionFactorsWidget0[row, col].ToString();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Works on the 5 x 11 grid named etbCorr1_row_col, 55 cells. The loop writes "0" in both
        /// modes; with defaults, the listed cells are then set one by one, and the rest stay 0.
        /// </summary>
        private void ClearCorrectonFactorWidget1(bool useDefaultValues = true)
        {
            String elementNameOfTextbox = "etbCorr1_{0}_{1}";

            for (int row = 0; row < 5; row++)
            {
                for (int col = 0; col < 11; col++)
                {
                    // Cell lookup by name across all child controls; names with no match are
                    // skipped.
                    Control[] tmpArray = Controls.Find(string.Format(elementNameOfTextbox, row.ToString(), col.ToString()), true);
                    
                    if ( tmpArray != null && tmpArray.Length > 0 )
                    {
                        tmpArray[0].Text = "0";
                    }

                }
            }

            // Defaults for widget 1 are all explicit: columns 3 to 7 of rows 0 to 2 are not listed
            // and keep the 0 from the loop.
            if (useDefaultValues)
            {
                etbCorr1_0_0.Text = "122";
                etbCorr1_0_1.Text = "122";
                etbCorr1_0_2.Text = "122";
                etbCorr1_0_8.Text = "122";
                etbCorr1_0_9.Text = "122";
                etbCorr1_0_10.Text = "160";
                                                
                etbCorr1_1_0.Text = "64";
                etbCorr1_1_1.Text = "83";
                etbCorr1_1_2.Text = "83";
                etbCorr1_1_8.Text = "122";
                etbCorr1_1_9.Text = "70";
                etbCorr1_1_10.Text = "77";
                                                
                etbCorr1_2_0.Text = "83";
                etbCorr1_2_1.Text = "122";
                etbCorr1_2_2.Text = "83";
                etbCorr1_2_8.Text = "64";
                etbCorr1_2_9.Text = "64";
                etbCorr1_2_10.Text = "64";
                                                            
                etbCorr1_3_0.Text = "64";
                etbCorr1_3_1.Text = "64";
                etbCorr1_3_2.Text = "122";
                etbCorr1_3_3.Text = "64";
                etbCorr1_3_4.Text = "64";
                etbCorr1_3_5.Text = "58";
                etbCorr1_3_6.Text = "58";
                etbCorr1_3_7.Text = "58";
                etbCorr1_3_8.Text = "115";
                etbCorr1_3_9.Text = "122";
                etbCorr1_3_10.Text = "64";
                                                        
                etbCorr1_4_0.Text = "64";
                etbCorr1_4_1.Text = "64";
                etbCorr1_4_2.Text = "141";
                etbCorr1_4_3.Text = "141";
                etbCorr1_4_4.Text = "141";
                etbCorr1_4_5.Text = "141";
                etbCorr1_4_6.Text = "141";
                etbCorr1_4_7.Text = "141";
                etbCorr1_4_8.Text = "141";
                etbCorr1_4_9.Text = "141";
                etbCorr1_4_10.Text = "141";
            }

        }
                
        /// <summary>
        /// Copies oButtonList_DMUIC.CorrectionFactorsWidget1 into the etbCorr1 grid. Cells outside
        /// the array's dimensions are skipped and keep their previous text.
        /// </summary>
        private void SetCorrectonFactorWidget1()
        {
            String elementNameOfTextbox = "etbCorr1_{0}_{1}";
            Byte[,] correctionFactorsWidget1 = oButtonList_DMUIC.CorrectionFactorsWidget1;

            for (int row = 0; row < 5; row++)
            {
                for (int col = 0; col < 11; col++)
                {
                    // Guards against arrays smaller than the 5 x 11 grid.
                    if (row < correctionFactorsWidget1.GetLength(0) && col < correctionFactorsWidget1.GetLength(1))
                    {
                        // For example, row 4, column 10 looks up "etbCorr1_4_10".
                        Control[] tmpArray = Controls.Find(string.Format(elementNameOfTextbox, row.ToString(), col.ToString()), true);

                        if (tmpArray != null && tmpArray.Length > 0)
                        {
                            tmpArray[0].Text = correctionFactorsWidget1[row, col].ToString();
                        }
                    }
                }
            }
        }

        #endregion
        #region device communication

        /// <summary>
        /// Wait for connection of the TC1 Synaptic Controller Board.
        /// </summary>
        /// <returns>communication error; ERR_CONNECTION_TIMEOUT if time exceeded</returns>
        private enCommunicationErrors Wait4IsAlive()
        {
            // Uses the default wait of 1000 ms.
            return Wait4IsAlive(1000);
        }

        /// <summary>
        /// Wait for connection of the TC1 Synaptic Controller Board.
        /// </summary>
        /// <param name="iTimeout">Timeout in milliseconds</param>
        /// <returns>communication error; ERR_CONNECTION_TIMEOUT if time exceeded</returns>
        private enCommunicationErrors Wait4IsAlive(int iTimeout)
        {
            // Stays OK if the state already is, or becomes, CONNECTED_ISALIVE before the deadline.
            enCommunicationErrors error = enCommunicationErrors.OK;

            //* wait for finishing thread
            DateTime d = DateTime.Now.AddMilliseconds(iTimeout);
            // Polls the shared state every 10 ms while pumping window messages. The state is
            // changed by code outside this loop, which only reads it.
            while (this.CBConnectionCheckState != EnThreadState.CONNECTED_ISALIVE)
            {
                Application.DoEvents();
                Thread.Sleep(10);
                // Past the deadline, enCommunicationErrors.timeout is returned. With iTimeout
                // 1000, about 100 polls happen before that.
                if (DateTime.Now.CompareTo(d) == 1)
                {
                    error = enCommunicationErrors.timeout;
                    break;
                }
            }
            // Callers in this file ignore this value and go on to set a task state anyway.
            return error;
        }

        #endregion
    }
}
