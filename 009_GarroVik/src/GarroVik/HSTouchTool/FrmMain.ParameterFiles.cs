/*
 * Loads and saves the touch-device parameter files and moves values between the form's controls
 * and the in-memory button-list objects, with date and culture helpers for the stamps written into
 * the data. Loading runs ReadParameterFile, then LoadLPTParameterFile, then a tag-by-tag parse of
 * Key=Value lines, then Import on an SButtonImage or an SButtonImageDMUI chosen by the device
 * family, and finally fills the form. Saving runs SaveParameterFile() or SaveAsParameterFile(),
 * which check the values and pick a path, then SaveParameterFile(path) and WriteParameterFile.
 * WriteParameterFile first copies the form into the list through
 * UpdateValuesToButtonListThreadSafe and then writes four tagged lines around the exported data
 * string. The fields oButtonList, oButtonList_DMUIC, FilePath and strParameterDirectory are shared
 * by all these steps, and the click handlers skip a click while IsGUILocked is set.
 */
using System;
using System.IO;
using System.IO.Ports;

using System.Text;
using System.Windows.Forms;

using System.Threading;

using GarroVik.Tools.Utilities;
using GarroVik.ObjectData;

using GarroVik.UserControls.EnhancedDrawingArea;
using GarroVik.UserControls;
using System.Linq;


namespace GarroVik.HSTouchTool
{
    public partial class FrmMain
    {
        #region ReadParameterFile

        /// <summary>
        /// Returns NO_FILE_SELECTED when the path does not exist. It returns
        /// ERROR_ON_IMPORT_HS_TOUCH_PARAMETER when the load fails, a tag value does not parse, the
        /// import is rejected, a TOUCH list has no button elements, or anything throws. Both try
        /// blocks map exceptions to that same code, so the caller never sees an exception from
        /// here.
        /// </summary>
        private enCommunicationErrors ReadParameterFile( string sFilePath )
        {
            enCommunicationErrors ec = enCommunicationErrors.OK;
            // DoEvents lets the form process pending messages, so the status text is painted
            // before the blocking file work starts.
            ShowResults( "Loading Parameter File" );
            Application.DoEvents();

            try
            {
                if ( File.Exists( sFilePath ) )
                {
                    // NewParameter runs before any parsing, so whatever it sets up stays in place
                    // even when the import below fails and an error is returned.
                    NewParameter( );
                    Application.DoEvents( );

                    String stringData = string.Empty;
                    // stringData is filled through the ref argument, and it is only used when the
                    // load returns OK.
                    ec = LoadLPTParameterFile( sFilePath, ref stringData );

                    if ( ec == enCommunicationErrors.OK )
                    {
                        // Blank lines are dropped by RemoveEmptyEntries, so a file that holds one
                        // non-empty line takes the single-line branch below, however it ends.
                        string[] aSplittedData = stringData.Split( new string[ ] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);

                        // These defaults apply to every tag the file leaves out: structure version
                        // 0, the TOUCH family, the HSTOUCH_UD type and an empty data string.
                        int nStructureVersion = 0;
                        EnDeviceFamily eDeviceFamilyFromFile = EnDeviceFamily.TOUCH;

                        EnHSTouchType eDeviceTypeFromFile = EnHSTouchType.HSTOUCH_UD;
                        string stringVersion = string.Empty;

                        // A one-line file is taken as it stands: the whole line becomes the data
                        // string handed to Import, with structure version 0 and the HSTOUCH_UD
                        // type.
                        if ( aSplittedData.Length == 1 )
                        {
                            nStructureVersion = 0;
                            stringVersion = aSplittedData[ 0 ];
                            eDeviceTypeFromFile = EnHSTouchType.HSTOUCH_UD;
                        }
                        else
                        {
                            // A value that does not parse throws here and is mapped to the import
                            // error. Because ec is then no longer OK, the GUI is never switched
                            // for this file.
                            try
                            {
                                foreach ( string stringLine in aSplittedData )
                                {
                                    // Only element 1 is read as the value, so the value is the
                                    // text between the first '=' and any next one. A line with no
                                    // '=' whose whole text equals a tag throws when index 1 is
                                    // read.
                                    string[] aSplittedParameterLine = stringLine.Split( new char[ ] { '=' } );

                                    // Lines whose key matches no tag fall to default and are
                                    // ignored, so extra or unknown lines do not fail the load.
                                    switch ( aSplittedParameterLine[ 0 ] )
                                    {
                                        case C_VERSION_TAG:
                                            // int.Parse throws on a non-numeric value, which the
                                            // catch below turns into the import error.
                                            nStructureVersion = int.Parse( aSplittedParameterLine[ 1 ] );
                                            break;

                                        case C_DEVICETYPE_TAG:
                                            // Enum.Parse accepts either a member name or a numeric
                                            // string, and the result is then lowered by one. For
                                            // example, a file value of 2 yields the member whose
                                            // value is 1. For structure version 2 and up, this
                                            // value is later replaced by the type stored in the
                                            // data.
                                            eDeviceTypeFromFile = (EnHSTouchType)Enum.Parse( typeof( EnHSTouchType ), aSplittedParameterLine[ 1 ] ) - 1;
                                            break;

                                        case C_DATA_TAG:
                                            // The value of the data tag is kept in stringVersion
                                            // and is what Import receives below.
                                            stringVersion = aSplittedParameterLine[ 1 ];
                                            break;

                                        case C_DEVICEFAMILY_TAG:
                                            // The family may be written as a number, which matches
                                            // WriteParameterFile writing the enum's integer value.
                                            // A name or number Enum.Parse cannot map throws and
                                            // becomes the import error.
                                            eDeviceFamilyFromFile = (EnDeviceFamily)Enum.Parse(typeof(EnDeviceFamily), aSplittedParameterLine[ 1 ]);
                                            break;

                                        case C_STRUCTURE_VERSION:
                                            string structureVersion = aSplittedParameterLine[ 1 ];
                                            break;

                                        default:
                                            break;
                                    }
                                }
                            }
                            catch ( Exception )
                            {
                                ec = enCommunicationErrors.ERROR_ON_IMPORT_HS_TOUCH_PARAMETER;
                            }
                        }

                        // The import below runs only when every tag line parsed. If the family is
                        // neither TOUCH nor TOUCH_UI, neither branch runs and ec stays OK.
                        if ( ec == enCommunicationErrors.OK )
                        {
                            if ( eDeviceFamilyFromFile == EnDeviceFamily.TOUCH )
                            {
                                SButtonImage importedSButtonImage = new SButtonImage ( );
                                // Import returns false when the data string is not accepted. The
                                // GUI is switched to the TOUCH layout on the next line even in
                                // that case, because the switch comes before bRet is checked.
                                bool bRet = importedSButtonImage.Import( stringVersion );

                                SwitchGUIThreadSafe( EnDeviceFamily.TOUCH, new Version( 0, 0, 0 ) );

                                if ( bRet )
                                {
                                    // oButtonList is only replaced by a successful import.
                                    oButtonList = importedSButtonImage;

                                    // An import that yields no button elements counts as a failed
                                    // import, and the button panel is cleared.
                                    if ( oButtonList.HasButtonElements )
                                    {
                                        // From structure version 2 on, the device type stored
                                        // inside the data wins over the type tag. A version 1 file
                                        // keeps the tag value.
                                        if ( nStructureVersion >= 2 )
                                        {
                                            eDeviceTypeFromFile = oButtonList.DeviceType;
                                        }

                                        SetCheckStateRadioButtons(eDeviceTypeFromFile);
                                        FillListView( EnDeviceFamily.TOUCH );

                                        // These values are written with the current culture's
                                        // ToString. UpdateValuesToButtonList strips that culture's
                                        // group separator before parsing them back.
                                        etbSelfTouchThresh.Text              = oButtonList.SelfTouchThresh.ToString( );
                                        etbSelfScanTime.Text                 = oButtonList.SelfScanTime.ToString( );
                                        etbMutTouchThresh.Text               = oButtonList.MutTouchThresh.ToString( );
                                        etbMutScanTime.Text                  = oButtonList.MutScanTime.ToString( );

                                        // Immunity values are only shown for structure version 3
                                        // and up, and only when the imported list has them. Older
                                        // files or lists without them get InitImmunityParameter
                                        // instead.
                                        if ( ( nStructureVersion >= 3 ) && oButtonList.HasImmunityParameter )
                                        {
                                            etbSendKeyDelay.Text             = oButtonList.ImmunityParameter.SendKeyDelay.ToString( );
                                            etbSendKeyDelayHighNoise.Text    = oButtonList.ImmunityParameter.SendKeyDelayHighNoise.ToString( );
                                            etbKeyDetectionDelay.Text        = oButtonList.ImmunityParameter.KeyDetectionDelay.ToString( );
                                            etbKeyHistory.Text               = oButtonList.ImmunityParameter.KeyHistory.ToString( );
                                            etbSelfTouchNoiseThreshLow.Text  = oButtonList.ImmunityParameter.SelfTouchNoiseThreshLow.ToString( );
                                            etbSelfTouchNoiseThreshHigh.Text = oButtonList.ImmunityParameter.SelfTouchNoiseThreshHigh.ToString( );
                                            etbSelfTouchNoiseThreshBlock.Text= oButtonList.ImmunityParameter.SelfTouchNoiseThreshBlock.ToString( );
                                        }
                                        else
                                        {
                                            InitImmunityParameter( );
                                        }
                                    }
                                    else
                                    {
                                        ClearButtonsPanel( );
                                        ec = enCommunicationErrors.ERROR_ON_IMPORT_HS_TOUCH_PARAMETER;
                                    }
                                }
                                else
                                {
                                    ec = enCommunicationErrors.ERROR_ON_IMPORT_HS_TOUCH_PARAMETER;
                                }
                            }
                            else if ( eDeviceFamilyFromFile == EnDeviceFamily.TOUCH_UI )
                            {
                                // The TOUCH_UI layout is switched using the structure version of
                                // the imported object. As in the TOUCH branch, this happens before
                                // the import result is checked.
                                SButtonImageDMUI importedSButtonImageDMUI = new SButtonImageDMUI ( );
                                bool bRet = importedSButtonImageDMUI.Import( stringVersion );
                                SwitchGUIThreadSafe( EnDeviceFamily.TOUCH_UI, importedSButtonImageDMUI.StructureVersion );

                                if ( bRet )
                                {
                                    oButtonList_DMUIC = importedSButtonImageDMUI;
                                    // SetParameterToGUI fills the form only after
                                    // oButtonList_DMUIC has been replaced by the imported object.
                                    SetParameterToGUI( EnDeviceFamily.TOUCH_UI );
                                }
                                else
                                {
                                    ec = enCommunicationErrors.ERROR_ON_IMPORT_HS_TOUCH_PARAMETER;
                                }
                            }
                        }
                    }
                    else
                    {
                        // A failed LoadLPTParameterFile is reported as an import error rather than
                        // passing on its own code.
                        ec = enCommunicationErrors.ERROR_ON_IMPORT_HS_TOUCH_PARAMETER;
                    }
                }
                else
                {
                    ec = enCommunicationErrors.NO_FILE_SELECTED;
                }
            }
            catch ( Exception )
            {
                ec = enCommunicationErrors.ERROR_ON_IMPORT_HS_TOUCH_PARAMETER;
            }

            return ec;
        }

        #endregion ReadParameterFile

        #region ChooseFileDialog

        /// <summary>
        /// Returns the chosen file path, or an empty string when the dialog is cancelled. The zip
        /// flag only widens the filter, and on OK the folder is remembered in strParameterDirectory
        /// for the next dialog.
        /// </summary>
        private string ChooseParameterFileOpenDialog(bool bAllowZipFiles )
        {
            string sRetPath = "";

            OpenFileDialog ofd = new OpenFileDialog( );

            // With CheckFileExists set, the dialog only closes with OK on a file that exists.
            ofd.CheckFileExists = true;
            ofd.CheckPathExists = true;
            ofd.AddExtension    = true;
            ofd.Multiselect     = false;
            ofd.RestoreDirectory = false;

            if ( bAllowZipFiles )
            {
                // The filter lists description and pattern pairs separated by '|', with ';'
                // separating the patterns inside one pair. The first pair therefore shows .lpt and
                // .zip files together.
                ofd.Filter = @"GarroVik touch parameter files (*.lpt, *.zip)|*.lpt;*.zip|GarroVik touch parameter files (*.lpt)|*.lpt|Zipped files (*.zip)|*.zip";
            }
            else
            {
                ofd.Filter = @"GarroVik touch parameter files (*.lpt)|*.lpt";
            }

            // With AddExtension set, DefaultExt is appended when the user types a name without an
            // extension.
            ofd.DefaultExt = c_sLptExtension;
            ofd.Title      = "Please choose a GarroVik HS Touch parameter file...";

            // The remembered folder is only used when it still exists, so a deleted folder falls
            // back to the dialog's own choice.
            if ( System.IO.Directory.Exists( strParameterDirectory ) )
            {
                ofd.InitialDirectory = strParameterDirectory;
            }

            if ( ofd.ShowDialog( ) == DialogResult.OK )
            {
                // On Vista or higher, the remembered folder is taken from the chosen file. On
                // older systems it is read from the process current directory, which the dialog
                // may leave at the chosen folder because RestoreDirectory is false.
                if ( clsSysInfo.isStartedOnVistaOrHigher( ) )
                {
                    if ( File.Exists( ofd.FileName ) )
                    {
                        strParameterDirectory = Path.GetDirectoryName( ofd.FileName );
                    }
                }
                else
                {
                    strParameterDirectory = Environment.CurrentDirectory;
                }

                sRetPath = ofd.FileName;
            }
            else
            {
                sRetPath = String.Empty;
            }

            return sRetPath;
        }

        #endregion ChooseFileDialog

        #region Open
        /// <summary>
        /// Ignores the click while another operation holds IsGUILocked. The finally block releases
        /// the lock even if LoadParameterFile throws.
        /// </summary>
        private void OpenToolStripButton_Click( object sender, EventArgs e )
        {
            if ( IsGUILocked )
            {
                return;
            }
            try
            {
                IsGUILocked = true;
                LoadParameterFile( );
            }
            finally
            {
                IsGUILocked = false;
            }
        }

        /// <summary>
        /// Same guard and flow as the toolbar button, so both entry points behave alike.
        /// </summary>
        private void OpenMainSubMenuItem_Click( object sender, EventArgs e )
        {
            if ( IsGUILocked )
            {
                return;
            }
            try
            {
                IsGUILocked = true;
                LoadParameterFile( );
            }
            finally
            {
                IsGUILocked = false;
            }
        }
        #endregion Open

        #region Save

        /// <summary>
        /// Checks the values for the current family and picks the list to save. It then reuses the
        /// stored path when there is one, and otherwise asks the user for a path. Each failure is
        /// shown with ShowResults and returned as an error code, and no file is written.
        /// </summary>
        private enCommunicationErrors SaveParameterFile( )
        {
            string strFileDialogPath = String.Empty;

            // Any state other than TOUCH or TOUCH_UI falls to default and is reported as
            // ERROR_ON_NO_BUTTON_ELEMENT_SELECTED.
            EnDeviceFamily eAppGUIState = GetCurrentGUIState( );
            
            switch ( eAppGUIState )
            {
                case EnDeviceFamily.TOUCH:
                    if ( !CheckSensitivityParameterThreadSafe( ) )
                    {
                        ShowResults( "Error: Wrong sensitivity parameter value", true );
                        return enCommunicationErrors.ERROR_ON_WRONG_PARAMETER;
                    }
                    if ( !CheckImmunityParameterThreadSafe( ) )
                    {
                        ShowResults( "Error: Wrong immunity parameter value", true );
                        return enCommunicationErrors.ERROR_ON_WRONG_PARAMETER;
                    }
                    break;
                case EnDeviceFamily.TOUCH_UI:
                    if ( !CheckMinTimeoutsThreadSafe( ) )
                    {
                        ShowResults( "Error: Wrong activity timeout parameter value", true );
                        return enCommunicationErrors.ERROR_ON_WRONG_PARAMETER;
                    }
                    break;

                default:
                    ShowResults( "Error: " + enCommunicationErrors.ERROR_ON_NO_BUTTON_ELEMENT_SELECTED.ToString(), true );
                    return enCommunicationErrors.ERROR_ON_NO_BUTTON_ELEMENT_SELECTED;
            }

            // oButtonList is taken first and then replaced for TOUCH_UI, so TOUCH is the
            // fall-through choice.
            SButtonImageAbstract oButtonToSave = (SButtonImageAbstract ) oButtonList;

            if ( eAppGUIState == EnDeviceFamily.TOUCH_UI )
            {
                oButtonToSave = ( SButtonImageAbstract ) oButtonList_DMUIC;
            }

            if ( oButtonToSave.HasButtonElements )
            {
                // When FilePath holds a container path, the user is asked for a new path instead
                // of writing to the remembered one. Only a plain FilePath is written to without a
                // dialog.
                if ( FilePath.HasContainerFilePath )
                {
                    strFileDialogPath = ChooseParameterFileSaveDialog( );
                }
                else if ( FilePath.HasFilePath )
                {
                    strFileDialogPath = FilePath.FilePath;
                }
                else
                {
                    strFileDialogPath = ChooseParameterFileSaveDialog( );
                }

                // ChooseParameterFileSaveDialog returns an empty string on cancel, which is turned
                // into USER_CANCEL here.
                if ( strFileDialogPath == String.Empty )
                {
                    ShowResults( "User Cancel" );
                    return (enCommunicationErrors)enCommunicationErrors.USER_CANCEL;
                }

                // Hands off to the path overload, which writes the file and updates FilePath on
                // success.
                return SaveParameterFile( strFileDialogPath );
            }
            else
            {
                ShowResults( "Error: " + enCommunicationErrors.ERROR_ON_NO_BUTTON_ELEMENT_SELECTED.ToString(), true );
                return enCommunicationErrors.ERROR_ON_NO_BUTTON_ELEMENT_SELECTED;
            }
        }

        // Saves the current LPT parameters to a new file specified by the user.
        private enCommunicationErrors SaveAsParameterFile()
        {
            // Unlike SaveParameterFile(), this always shows the dialog, even when FilePath already
            // holds a path.
            string strFileDialogPath = String.Empty;

            // Clear the results label to indicate that a new operation is starting.
            lblResults.Text = "";

            // Get the current GUI state to determine which device is being configured.
            EnDeviceFamily eAppGUIState = GetCurrentGUIState();

            // Validate the parameters for the current device family.
            switch (eAppGUIState)
            {
                case EnDeviceFamily.TOUCH:
                    // Check if the sensitivity parameters are valid.
                    if (!CheckSensitivityParameterThreadSafe())
                    {
                        ShowResults("Error: Wrong sensitivity parameter value", true);
                        return enCommunicationErrors.ERROR_ON_WRONG_PARAMETER;
                    }
                    // Check if the immunity parameters are valid.
                    if (!CheckImmunityParameterThreadSafe())
                    {
                        ShowResults("Error: Wrong immunity parameter value", true);
                        return enCommunicationErrors.ERROR_ON_WRONG_PARAMETER;
                    }
                    break;
                case EnDeviceFamily.TOUCH_UI:
                    // Check if the activity timeout parameters are valid.
                    if (!CheckMinTimeoutsThreadSafe())
                    {
                        ShowResults("Error: Wrong activity timeout parameter value", true);
                        return enCommunicationErrors.ERROR_ON_WRONG_PARAMETER;
                    }
                    break;

                default:
                    // If the device family is not supported, show an error and return.
                    ShowResults("Error: " + enCommunicationErrors.ERROR_ON_NO_BUTTON_ELEMENT_SELECTED.ToString(), true);
                    return enCommunicationErrors.ERROR_ON_NO_BUTTON_ELEMENT_SELECTED;
            }

            // Select the correct button list object to save based on the device family.
            SButtonImageAbstract oButtonToSave = (SButtonImageAbstract)oButtonList;

            if (eAppGUIState == EnDeviceFamily.TOUCH_UI)
            {
                // Update the structure version from the GUI combo box.
                oButtonList_DMUIC.StructureVersion = (Version)cmbParameterStructureVersion.SelectedItem;
                // The combo box version is stored on oButtonList_DMUIC before HasButtonElements is
                // checked, so it is set even when the save is then refused.
                oButtonToSave = (SButtonImageAbstract)oButtonList_DMUIC;
            }

            // Check if there are any buttons to save.
            if (oButtonToSave.HasButtonElements)
            {
                // Always open a save file dialog for the 'Save As' functionality.
                strFileDialogPath = ChooseParameterFileSaveDialog();

                // On cancel no file is written and FilePath keeps its previous value.
                if (strFileDialogPath == String.Empty)
                {
                    // If the user cancels the dialog, show a message and return.
                    ShowResults("User Cancel");
                    return (enCommunicationErrors)enCommunicationErrors.USER_CANCEL;
                }

                // Save the parameters to the chosen file path.
                return SaveParameterFile(strFileDialogPath);
            }
            else
            {
                // If no buttons are available to save, show an error message.
                ShowResults("Error: " + enCommunicationErrors.ERROR_ON_NO_BUTTON_ELEMENT_SELECTED.ToString(), true);
                return enCommunicationErrors.ERROR_ON_NO_BUTTON_ELEMENT_SELECTED;
            }
        }

        /// <summary>
        /// Writes the file, then records the path and reports the outcome; the error text includes
        /// the enum name of the returned code.
        /// </summary>
        private enCommunicationErrors SaveParameterFile(string sFilePath )
        {
            enCommunicationErrors ec = enCommunicationErrors.OK;

            ec = WriteParameterFile( sFilePath );

            if ( ec == enCommunicationErrors.OK )
            {
                // FilePath is replaced only after a successful write. SaveParameterFile() reads it
                // to decide whether a dialog is needed next time.
                FilePath = new SFilePath( sFilePath );
                ShowResults( "Success" );
            }
            else
            {
                ShowResults( "Error Saving Parameter File: " + ec.ToString( ), true );
            }

            return ec;
        }

        /// <summary>
        /// Control values may only be read on the thread that created the form. Invoke runs
        /// UpdateValuesToButtonList there and blocks until it finishes, so the caller sees the
        /// updated list on return.
        /// </summary>
        public void UpdateValuesToButtonListThreadSafe( )
        {
            if ( this.InvokeRequired )
            {
                this.Invoke( new Action( UpdateValuesToButtonList ) );
            }
            else
            {
                if ( null != this )
                {
                    UpdateValuesToButtonList( );
                }
            }
        }

        /// <summary>
        /// Copies the form's values into oButtonList or oButtonList_DMUIC, depending on the current
        /// family. Every Parse call throws on empty, non-numeric or out-of-range text; for example
        /// "300" in a byte field gives OverflowException. Nothing is caught here, so
        /// WriteParameterFile turns such errors into INTERNAL_ERROR.
        /// </summary>
        private void UpdateValuesToButtonList( )
        {
            EnDeviceFamily eAppGUIState = GetCurrentGUIState( );
            if ( eAppGUIState == EnDeviceFamily.TOUCH )
            {
                // The list is created on demand, so a save works even when nothing was loaded
                // before.
                if ( null == oButtonList )
                {
                    oButtonList = new SButtonImage ( );
                }

                oButtonList.KeyLock       = rbKeyLockEnabled.Checked;
                oButtonList.SleepAfter10Min = cbAutoSleep10Min.Checked;
                oButtonList.DecimalPointEEPROMWritingIndicator = cbDecimalPointEEPROMWritingIndicator.Checked;
                // The current culture's group separator is removed before parsing, so text shown
                // as "1,000" in an en-US culture parses as 1000. byte.Parse then still rejects
                // anything above 255.
                oButtonList.SelfTouchThresh = byte.Parse(etbSelfTouchThresh.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.SelfScanTime = byte.Parse(etbSelfScanTime.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.MutTouchThresh = byte.Parse(etbMutTouchThresh.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.MutScanTime = byte.Parse(etbMutScanTime.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                // A new SImmunityParameter is built on every call, replacing the previous one
                // instead of changing it.
                oButtonList.ImmunityParameter = new SImmunityParameter ( )
                                                {    SendKeyDelay         = byte.Parse(etbSendKeyDelay.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                     SendKeyDelayHighNoise = byte.Parse(etbSendKeyDelayHighNoise.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                     KeyDetectionDelay = byte.Parse(etbKeyDetectionDelay.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                     KeyHistory = byte.Parse(etbKeyHistory.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                     SelfTouchNoiseThreshLow = byte.Parse(etbSelfTouchNoiseThreshLow.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                     SelfTouchNoiseThreshHigh = byte.Parse(etbSelfTouchNoiseThreshHigh.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                     SelfTouchNoiseThreshBlock = byte.Parse(etbSelfTouchNoiseThreshBlock.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""))
                                                };
            }
            else if ( eAppGUIState == EnDeviceFamily.TOUCH_UI )
            {
                if ( null == oButtonList_DMUIC )
                {
                    // When the combo box has no selection, the structure version falls back to the
                    // fixed 2.2.0 written here.
                    oButtonList_DMUIC = new SButtonImageDMUI
                    {
                        StructureVersion = (cmbParameterStructureVersion?.SelectedItem != null ? (Version)cmbParameterStructureVersion.SelectedItem : new Version(2, 2, 0)),
                    };
                }

                // The type starts as STANDARD and each checked radio button overrides it. If both
                // were checked, the later ENDURANCE assignment would win.
                oButtonList_DMUIC.DeviceType = EnDMUIHSTouchType.STANDARD;
                if ( rbLINHSTypeAlvelia.Checked ) { oButtonList_DMUIC.DeviceType = EnDMUIHSTouchType.ALVELIA; }
                if ( rbLINHSTypeEndurance.Checked ) { oButtonList_DMUIC.DeviceType = EnDMUIHSTouchType.ENDURANCE; }

                oButtonList_DMUIC.LEDIntensityInPercent        = byte.Parse(etbLedIntensityPercentage.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList_DMUIC.LEDIntensityBoostInPercent   = byte.Parse(etblblLedIntensityPercentageBoosted.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList_DMUIC.LedInitialIntensity          = byte.Parse(etbLedInitialIntensity.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));

                // The constructor arguments are positional, so the seven text boxes must stay in
                // the order of the SActivityTimeout constructor parameters.
                oButtonList_DMUIC.ActivityTimeout = new SActivityTimeout ( ushort.Parse(etbActivityTimeoutBOOT.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")), 
                                                                           ushort.Parse(etbActivityTimeoutKEYPRESSED.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")), 
                                                                           ushort.Parse(etbActivityTimeoutUART_LIN_COMM.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")), 
                                                                           ushort.Parse(etbActivityTimeoutAWAKEN_LIN.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                           ushort.Parse(etbActivityTimeoutAWAKEN_UART.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                           ushort.Parse(etbActivityTimeoutCAPSENSE.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")), 
                                                                           ushort.Parse(etbActivityTimeoutSHOWING_UI.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""))
                                                                         );

                // The four keyboard timeouts are parsed as ushort, so each must lie between 0 and
                // 65535 once group separators are removed.
                oButtonList_DMUIC.KeyboardTimeout = new SKeyboardTimeout ( ushort.Parse(etbKeyboardTimeoutMultiClick.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                           ushort.Parse(etbKeyboardTimeoutLongClick.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                           ushort.Parse(etbKeyboardTimeoutTouchHovering.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                           ushort.Parse(etbKeyboardTimeoutMicroswitchTouchAllowed.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""))
                                                                         );

                oButtonList_DMUIC.VirtualSKeyTimeout = ushort.Parse(etbVirtualSKeyTimeout.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList_DMUIC.VirtualEnduranceKeyTimeout = ushort.Parse(etbVirtualEnduranceKeyTimeout.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));

                // The noise thresholds pass in widget 0 at 750 kHz, widget 1 at 750 kHz, widget 0
                // at 1000 kHz, then widget 1 at 1000 kHz. This order must match the
                // SNoiseThreshold constructor.
                oButtonList_DMUIC.NoiseThreshold = new SNoiseThreshold( ushort.Parse( etbNoiseThresholdWidget0_750kHz.Text.Replace( System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "" ) ), 
                                                                        ushort.Parse(etbNoiseThresholdWidget1_750kHz.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                        ushort.Parse(etbNoiseThresholdWidget0_1000kHz.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                        ushort.Parse(etbNoiseThresholdWidget1_1000kHz.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) );

                // The noise strategy is cast from a parsed byte, and C# allows that cast for any
                // byte value, even one with no named ENoiseStrategy member. The noise level
                // threshold is the only uint here, so it accepts values far above the byte fields.
                oButtonList_DMUIC.CapsenseKeyboardSettings = new SCapsenseKeyboardSettings( byte.Parse(etbAboveThresholdHistoryLength.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            byte.Parse(etbMinAboveThresholdHistoryBitCnt.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            byte.Parse(etbAboveThresholdHystHistoryLength.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            byte.Parse(etbMinAboveThresholdHystBitCnt.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            byte.Parse(etbRealStateHistoryLength.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            byte.Parse(etbMinRealStateBitCnt.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            byte.Parse(etbReportHistoryLength.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            byte.Parse(etbMinReportMaskCnt.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            cbEmptyAllCapSenseBuffersAfterRelease.Checked,
                                                                                            cbApplyCorrectionOnlyAboveNoiseThreshold.Checked,
                                                                                            byte.Parse(etbLockStartCollectingCycle.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            byte.Parse(etbLockCollectingDurationCycle.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            cbDriveBeforeLockSampling.Checked,
                                                                                            cbDriveDuringLockSampling.Checked,
                                                                                            byte.Parse(etbDriveEvenIfAdditionalTolerance.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            byte.Parse(etbDriveEvenIfMissingTolerance.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            uint.Parse(etbNoiseLevelThreshold.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            (SCapsenseKeyboardSettings.ENoiseStrategy)byte.Parse(etbStrategyWhenNoiseAboveThreshold.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")),
                                                                                            cbApplyCorrectionFactorWhenHeavyNoise.Checked
                                                                                          );

                oButtonList_DMUIC.KeyLock = rbKeyLockEnabled_TOUCHUI.Checked;

                // The 3 by 13 factor grid is read from text boxes named by row and column. For
                // example, i=1 and j=12 looks up "etbCorr0_1_12".
                byte[,] aCorrectionFactorsWidget0 = new byte[3,13];
                string stringWidget0Name = "etbCorr0_{0}_{1}";
                for ( int i = 0; i < 3; i++ )
                {
                    for( int j = 0; j < 13; j++ )
                    {
                        // With the second argument true, Controls.Find also searches nested
                        // containers such as panels and tab pages. Where no box with the name is
                        // found, the factor is stored as 0.
                        var txtboxResF = Controls.Find( string.Format( stringWidget0Name, i.ToString(), j.ToString() ), true );

                        if ( txtboxResF != null && txtboxResF.Length > 0 )
                        {
                            aCorrectionFactorsWidget0[ i, j ] = byte.Parse( txtboxResF[ 0 ].Text.Replace( System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "" ) );
                        }
                        else
                        {
                            aCorrectionFactorsWidget0[ i, j ] = 0;
                        }
                    }
                }

                oButtonList_DMUIC.CorrectionFactorsWidget0 = aCorrectionFactorsWidget0;

                // Same lookup for the 5 by 11 grid of the second widget, with the name pattern
                // "etbCorr1_i_j".
                byte[,] aCorrectionFactorsWidget1 = new byte[5,11];
                string stringWidget1Name = "etbCorr1_{0}_{1}";
                for ( int i = 0; i < 5; i++ )
                {
                    for ( int j = 0; j < 11; j++ )
                    {
                        var txtboxResF = Controls.Find( string.Format( stringWidget1Name, i.ToString(), j.ToString() ), true );

                        if ( txtboxResF != null && txtboxResF.Length > 0 )
                        {
                            aCorrectionFactorsWidget1[ i, j ] = byte.Parse( txtboxResF[ 0 ].Text.Replace( System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "" ) );
                        }
                        else
                        {
                            aCorrectionFactorsWidget1[ i, j ] = 0;
                        }
                    }
                }

                oButtonList_DMUIC.CorrectionFactorsWidget1 = aCorrectionFactorsWidget1;

                oButtonList_DMUIC.GestureArea = lstGestureAreaList;

                // The user and date stamps are regenerated on every save, so they record the last
                // write, not the original one.
                oButtonList_DMUIC.ParametrizationUserInfo  = GenerateParametrizationUserInfoString( );
                oButtonList_DMUIC.ParametrizationDateTime = GenerateParametrizationDateInfoString( );
            }
        }

        /// <summary>
        /// Joins the domain, cut to 15 characters, and the pseudonymised user name, cut to 20, as
        /// "domain/name". The result is therefore at most 36 characters long.
        /// </summary>
        private string GenerateParametrizationUserInfoString( )
        {
            string strPseudoUserName = "";
            string strDomainName = "";
            strPseudoUserName = clsSysInfo.getPseudoAnonymous( clsSysInfo.getCurrentEnvironmentUserName( ) );
            
            if ( strPseudoUserName.Length > 20 ) 
            { 
                strPseudoUserName = strPseudoUserName.Substring( 0, 20 ); 
            }

            strDomainName = clsSysInfo.getCurrentDomain( );

            if ( strDomainName.Length > 15 )
            {
                strDomainName = strDomainName.Substring( 0, 15 );
            }

            return strDomainName + "/" + strPseudoUserName;
        }

        /// <summary>
        /// Produces a de-DE style stamp of at most 16 characters. If the culture conversion throws,
        /// it falls back to the local short date and time, which is cut the same way.
        /// </summary>
        private string GenerateParametrizationDateInfoString( )
        {
            string strPrmDate = "";
            int nMaxLength = 16;

            try
            {
                // DateTime.Now.ToString() uses the current culture, which is also the culture the
                // conversion parses with. When that culture is already de-DE, the text returns
                // unconverted with seconds, for example dd.MM.yyyy HH:mm:ss at 19 characters, and
                // the cut to 16 drops ":ss".
                strPrmDate = ConvertLocalDateTimeToGermanCulture( DateTime.Now.ToString( ), true, true );
            }
            catch ( Exception )
            {
                strPrmDate = DateTime.Now.ToShortDateString( ) + " " + DateTime.Now.ToShortTimeString( );
            }

            if ( strPrmDate.Length > nMaxLength )
            {
                strPrmDate = strPrmDate.Substring( 0, nMaxLength );
            }

            return strPrmDate;
        }

        /// <summary>
        /// Any exception from reading the user name yields an empty string instead.
        /// </summary>
        public static string GetCurrentEnvironmentUserName( )
        {
            try
            {
                return System.Environment.UserName;
            }
            catch ( Exception )
            {
                return "";
            }
        }

        public static string GetPCName( )
        {
            return System.Environment.MachineName;
        }

        /// <summary>
        /// When the culture's CompareInfo name is already de-DE, the input is returned unchanged.
        /// Otherwise the date is re-rendered as a short date only, with no time part.
        /// </summary>
        public static string ConvertGermanDateToLocalCulture( string strDate )
        {
            if ( System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name == "de-DE" )
            {
                return strDate;
            }

            return ConvertDateTimeToCulture( strDate, "de-DE", System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name, true, false );
        }

        /// <summary>
        /// Same de-DE shortcut. The format defaults to the full date and time (bShort false,
        /// bDateTime true).
        /// </summary>
        public static string ConvertGermanDateTimeToLocalCulture( string strDateTime, bool bShort = false, bool bDateTime = true )
        {
            if ( System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name == "de-DE" )
            {
                return strDateTime;
            }

            return ConvertDateTimeToCulture( strDateTime, "de-DE", System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name, bShort, bDateTime );
        }

        /// <summary>
        /// Reverse direction: parses with the current culture and renders a de-DE short date. It is
        /// a no-op when the current culture is de-DE.
        /// </summary>
        public static string ConvertLocalDateToGermanCulture( string strDate )
        {
            if ( System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name == "de-DE" )
            {
                return strDate;
            }

            return ConvertDateTimeToCulture( strDate, System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name, "de-DE", true, false );
        }
        /// <summary>
        /// Reverse direction, with the same defaults as ConvertGermanDateTimeToLocalCulture.
        /// GenerateParametrizationDateInfoString calls it with both flags true to get a short date
        /// and time.
        /// </summary>
        public static string ConvertLocalDateTimeToGermanCulture( string strDateTime, bool bShort = false, bool bDateTime = true )
        {
            if ( System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name == "de-DE" )
            {
                return strDateTime;
            }

            return ConvertDateTimeToCulture( strDateTime, System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name, "de-DE", bShort, bDateTime );
        }

        /// <summary>
        /// Parses with the input culture and formats with the output culture, temporarily switching
        /// the thread's CurrentCulture for the formatting calls and restoring it afterwards. A
        /// string the input culture cannot parse makes DateTime.Parse throw to the caller.
        /// </summary>
        public static string ConvertDateTimeToCulture( string strDateTime, string strNameInputCulture, string strNameOutputCulture, bool bShort = false, bool bDateTime = false )
        {
            System.Globalization.CultureInfo culture_input = new System.Globalization.CultureInfo( strNameInputCulture );
            // CreateSpecificCulture turns a neutral name into a specific culture, which is needed
            // for formatting dates.
            System.Globalization.CultureInfo culture_output = System.Globalization.CultureInfo.CreateSpecificCulture( strNameOutputCulture );

            System.Globalization.CultureInfo cultureInfoOld = System.Globalization.CultureInfo.CurrentCulture;

            System.Threading.Thread.CurrentThread.CurrentCulture = culture_input;

            // NoCurrentDateDefault gives a time-only string the date of DateTime.MinValue instead
            // of today.
            DateTime dateTime = DateTime.Parse( strDateTime, culture_input, System.Globalization.DateTimeStyles.NoCurrentDateDefault );

            // ToShortDateString, ToShortTimeString, ToLongDateString and the parameterless
            // ToString all format with the thread's current culture, which is why the output
            // culture is set here.
            System.Threading.Thread.CurrentThread.CurrentCulture = culture_output;

            string strDateTimeCon = string.Empty;

            // bShort with bDateTime gives the short date and short time; bShort alone gives only
            // the short date. Without bShort, bDateTime gives the full ToString text and otherwise
            // the long date.
            if ( bShort )
            {
                if ( bDateTime )
                {
                    strDateTimeCon = (dateTime.ToShortDateString( ) + " " + dateTime.ToShortTimeString( ));
                }
                else
                {
                    strDateTimeCon = (dateTime.ToShortDateString( ));
                }
            }
            else
            {
                if ( bDateTime )
                {
                    strDateTimeCon = dateTime.ToString( );
                }
                else
                {
                    strDateTimeCon = dateTime.ToLongDateString( );
                }
            }

            System.Threading.Thread.CurrentThread.CurrentCulture = cultureInfoOld;

            return strDateTimeCon;
        }

        /// <summary>
        /// The order matters here. The form is copied into the list first, then the TOUCH_UI
        /// structure version is taken from the combo box, then the list is exported and framed with
        /// tags. An empty export gives ERROR_ON_EXPORT_PARAMETER_FILE, and any exception, including
        /// text-box parse errors, gives INTERNAL_ERROR.
        /// </summary>
        private enCommunicationErrors WriteParameterFile(string sFilePath )
        {
            enCommunicationErrors ec = enCommunicationErrors.OK;
            StringBuilder stringBuilder = new StringBuilder();
            String stringparameter;

            ShowResults("Saving Parameter File");
            Application.DoEvents();
            
            try
            {
                // Update button list from GUI
                UpdateValuesToButtonListThreadSafe();

                // Get Data from data structur
                EnDeviceFamily eAppGUIState = GetCurrentGUIState( );
                // The list is chosen after the update above, so it holds the values just copied
                // from the form.
                SButtonImageAbstract oButtonToSave = ( SButtonImageAbstract ) oButtonList;

                if ( eAppGUIState == EnDeviceFamily.TOUCH_UI )
                {
                    // The structure version is read from the combo box again at write time, so the
                    // last selection decides the version written to the file.
                    oButtonList_DMUIC.StructureVersion = (Version)cmbParameterStructureVersion.SelectedItem;
                    oButtonToSave = ( SButtonImageAbstract ) oButtonList_DMUIC;
                }

                // An empty export string is the signal that nothing can be written.
                stringparameter = oButtonToSave.Export();

                if ( stringparameter != string.Empty )
                {
                    // The family is written as its integer value. ReadParameterFile parses it with
                    // Enum.Parse, which accepts numeric strings, so the value reads back as the
                    // same family.
                    stringBuilder.AppendLine("DeviceFamily=" + ((int)eAppGUIState).ToString());
                    stringBuilder.AppendLine("StructureVersion=" + oButtonToSave.StructureVersion.ToString());
                    stringBuilder.AppendLine("Version=" + C_FILE_VERSION.ToString());
                    stringBuilder.AppendLine("Data=" + stringparameter);

                    // Save to File
                    ec = SaveLPTParameterFile(sFilePath, stringBuilder.ToString());
                }
                else
                {
                    ec = enCommunicationErrors.ERROR_ON_EXPORT_PARAMETER_FILE;
                }
            }
            catch ( Exception )
            {
                ec = enCommunicationErrors.INTERNAL_ERROR;
            }

            return ec;
        }

        /// <summary>
        /// Returns the chosen path with the parameter extension ensured, or an empty string on
        /// cancel. On OK it also updates strParameterDirectory.
        /// </summary>
        private string ChooseParameterFileSaveDialog( )
        {
            SaveFileDialog sfd = new SaveFileDialog();
            sfd.CheckPathExists = true;
            sfd.RestoreDirectory = false;
            sfd.AddExtension = true;
            sfd.DefaultExt = c_sLptExtension;
            sfd.Filter = "GarroVik touch parameter files (*.lpt)|*.lpt";
            sfd.Title = "Please choose a path and name to save the GarroVik HS Touch parameter file...";

            if ( System.IO.Directory.Exists( strParameterDirectory ) )
            {
                sfd.InitialDirectory = strParameterDirectory;
            }
            if ( sfd.ShowDialog() == DialogResult.OK )
            {
                if ( clsSysInfo.isStartedOnVistaOrHigher( ) )
                {
                    // If Path.GetDirectoryName throws on the chosen name, the process current
                    // directory is remembered instead.
                    try
                    {
                        strParameterDirectory = Path.GetDirectoryName( sfd.FileName );
                    }
                    catch ( Exception )
                    {
                        strParameterDirectory = System.IO.Directory.GetCurrentDirectory( );
                    }
                }
                else
                {
                    strParameterDirectory = System.IO.Directory.GetCurrentDirectory( );
                }

                // The extension is compared without its dot and ignoring case. For example,
                // "params.LPT" is kept as it is, while a name ending in ".txt" gains the parameter
                // extension as a second one.
                if ( Path.GetExtension(sfd.FileName).Replace(".", "").ToLower( ).Equals( ( c_sLptExtension ).ToLower( ) ) )
                {
                    return sfd.FileName;
                }
                else
                {
                    return (sfd.FileName + "." + c_sLptExtension.ToLower( ));
                }
            }
            else
            {
                return "";
            }
        }

        /// <summary>
        /// Ignores the click while IsGUILocked is set. The returned error code is dropped, because
        /// SaveParameterFile() already reports each outcome through ShowResults.
        /// </summary>
        private void SaveToolStripButton_Click( object sender, EventArgs e )
        {
            if ( IsGUILocked ) { return; }
            try
            {
                IsGUILocked = true;

                SaveParameterFile( );
            }
            finally
            {
                IsGUILocked = false;
            }
        }
        #endregion Save
    }
}
