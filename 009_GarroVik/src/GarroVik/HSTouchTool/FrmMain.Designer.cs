using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GarroVik.UserControls;
using GarroVik.UserControls.EnhancedDrawingArea;

namespace GarroVik.HSTouchTool
{
    public partial class FrmMain : clsDPIAwarenessForm, EnhancedDrawingArea.IForm
    {
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GarroVik.HSTouchTool.FrmMain));
            this.sbStatusBar = new System.Windows.Forms.StatusStrip();
            this.ToolStripDropDownButtonConnected = new System.Windows.Forms.ToolStripDropDownButton();
            this.ToolStripStatusLabelControlbox = new System.Windows.Forms.ToolStripStatusLabel();
            this.ToolStripStatusLabelUsingText = new System.Windows.Forms.ToolStripStatusLabel();
            this.ToolStripStatusLabelConfigRev = new System.Windows.Forms.ToolStripStatusLabel();
            this.ToolStripInfo = new System.Windows.Forms.ToolStripStatusLabel();
            this.ToolStripStatusCOMPort = new System.Windows.Forms.ToolStripStatusLabel();
            this.mnuMainMenuStrip = new System.Windows.Forms.MenuStrip();
            this.FileMainMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.NewMainMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.OpenMainSubMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.SaveMainSubMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.SaveAsMainSubMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.RecentFilesSubMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.UploadMainSubMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.DownloadMainSubMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.VerifyStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
            this.CloseMainSubMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.InterfaceMainMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.CloseCOMMainSubMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.OpenCOMMainSubMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ToggleCOMMainSubMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ReinitComPortToolStripSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.ReInitComPortsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ReInitComPortsDevconMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
            this.OptionsMainMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.EnableAdvancedSettingsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.EnableImmunityParametertoolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.FlashMainMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.OpenFlashFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.FlashRecentFilesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.FlashImageFileInfoToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.FlashFirmwareToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.FlashDownloadToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.FlashContinuousToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.InfoMainMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.HelpMainMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.AboutMainSubMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.WindowTopMostToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pnlToolBarPanel = new System.Windows.Forms.Panel();
            this.MainToolStrip = new System.Windows.Forms.ToolStrip();
            this.ToolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.HSFamilyTypeToolStripLabel = new System.Windows.Forms.ToolStripLabel();
            this.cmbHSType = new System.Windows.Forms.ToolStripComboBox();
            this.ParameterStructureVersionToolStripLabel = new System.Windows.Forms.ToolStripLabel();
            this.cmbParameterStructureVersion = new System.Windows.Forms.ToolStripComboBox();
            this.toolStripSeparator10 = new System.Windows.Forms.ToolStripSeparator();
            this.NewToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.OpenToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.SaveAsToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.SaveToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.CutToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.CopyToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.PasteToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.FlashToolStripSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.OpenFlashFileToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.FlashFirmwareToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.FlashDownloadToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            this.UploadToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.DownloadToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.CTRevLabel = new System.Windows.Forms.ToolStripLabel();
            this.VerifyStripButton = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator9 = new System.Windows.Forms.ToolStripSeparator();
            this.HelpToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.CreateToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.RenameToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.DuplicateToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.DeleteToolStripButton = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator11 = new System.Windows.Forms.ToolStripSeparator();
            this.scMainSplitContainer = new System.Windows.Forms.SplitContainer();
            this.pnlView = new System.Windows.Forms.Panel();
            this.pnlDisplay = new System.Windows.Forms.Panel();
            this.lblLD = new System.Windows.Forms.Label();
            this.ctpbLED = new GarroVik.UserControls.ClickThroughPicturebox();
            this.enhDrawingArea = new GarroVik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea();
            this.pbDisplay = new System.Windows.Forms.PictureBox();
            this.lbl255 = new System.Windows.Forms.Label();
            this.lbl0 = new System.Windows.Forms.Label();
            this.lblRightBottomEdge = new System.Windows.Forms.Label();
            this.lblLeftTopEdge = new System.Windows.Forms.Label();
            this.gbPanel = new System.Windows.Forms.GroupBox();
            this.btnAddPanel = new System.Windows.Forms.Button();
            this.btnBack = new System.Windows.Forms.Button();
            this.btnFront = new System.Windows.Forms.Button();
            this.elbTools = new GarroVik.UserControls.EnhancedLabel();
            this.btnRemovePanel = new System.Windows.Forms.Button();
            this.btnClearPanel = new System.Windows.Forms.Button();
            this.btnSelectPanel = new System.Windows.Forms.Button();
            this.gbTypeSelector = new GarroVik.UserControls.EnhancedGroupbox();
            this.rbLINHSTypeStandard = new System.Windows.Forms.RadioButton();
            this.rbLINHSTypeEndurance = new System.Windows.Forms.RadioButton();
            this.rbHSCTouchUDWRK = new System.Windows.Forms.RadioButton();
            this.rbHSTouchUD = new System.Windows.Forms.RadioButton();
            this.rbLINHSTypeAlvelia = new System.Windows.Forms.RadioButton();
            this.rbHSTouchIL = new System.Windows.Forms.RadioButton();
            this.lblPanelBackground = new System.Windows.Forms.Label();
            this.pnlControl = new System.Windows.Forms.Panel();
            this.scBottomSplitContainer = new System.Windows.Forms.SplitContainer();
            this.etcParameter = new GarroVik.UserControls2.EnhancedTabControl();
            this.tbTouch = new System.Windows.Forms.TabPage();
            this.gbKeyLock = new System.Windows.Forms.GroupBox();
            this.rbKeyLockDisabled = new System.Windows.Forms.RadioButton();
            this.rbKeyLockEnabled = new System.Windows.Forms.RadioButton();
            this.gbImmunityParameter = new System.Windows.Forms.GroupBox();
            this.etbSelfTouchNoiseThreshBlock = new GarroVik.UserControls.EnhancedTrackbar();
            this.lblSelfTouchNoiseThresholdBlock = new System.Windows.Forms.Label();
            this.etbSendKeyDelay = new GarroVik.UserControls.EnhancedTrackbar();
            this.etbSendKeyDelayHighNoise = new GarroVik.UserControls.EnhancedTrackbar();
            this.etbKeyDetectionDelay = new GarroVik.UserControls.EnhancedTrackbar();
            this.etbKeyHistory = new GarroVik.UserControls.EnhancedTrackbar();
            this.etbSelfTouchNoiseThreshLow = new GarroVik.UserControls.EnhancedTrackbar();
            this.etbSelfTouchNoiseThreshHigh = new GarroVik.UserControls.EnhancedTrackbar();
            this.lblSelfTouchNoiseThresholdHigh = new System.Windows.Forms.Label();
            this.lblSelfTouchNoiseThresholdLow = new System.Windows.Forms.Label();
            this.lblKeyHistory = new System.Windows.Forms.Label();
            this.lblKeyDetectionDelay = new System.Windows.Forms.Label();
            this.lblSendKeyDelay = new System.Windows.Forms.Label();
            this.lblSendKeyDelayHighNoise = new System.Windows.Forms.Label();
            this.lblSelfTouchThresh = new System.Windows.Forms.Label();
            this.cbDecimalPointEEPROMWritingIndicator = new System.Windows.Forms.CheckBox();
            this.lblSelfScanTime = new System.Windows.Forms.Label();
            this.cbAutoSleep10Min = new System.Windows.Forms.CheckBox();
            this.lblMutTouchThresh = new System.Windows.Forms.Label();
            this.lblMutScanTime = new System.Windows.Forms.Label();
            this.etbMutScanTime = new GarroVik.UserControls.EnhancedTrackbar();
            this.etbSelfTouchThresh = new GarroVik.UserControls.EnhancedTrackbar();
            this.etbMutTouchThresh = new GarroVik.UserControls.EnhancedTrackbar();
            this.etbSelfScanTime = new GarroVik.UserControls.EnhancedTrackbar();
            this.tbTouchUI = new System.Windows.Forms.TabPage();
            this.etcTouchLINParameter = new GarroVik.UserControls.EnhancedTabControl();
            this.tbGeneralParameter = new System.Windows.Forms.TabPage();
            this.gbKeylock_TOUCHUI = new System.Windows.Forms.GroupBox();
            this.rbKeyLockDisabled_TOUCHUI = new System.Windows.Forms.RadioButton();
            this.rbKeyLockEnabled_TOUCHUI = new System.Windows.Forms.RadioButton();
            this.lblTOUCH_UI_Info = new System.Windows.Forms.Label();
            this.gbLINNoiseThreshold = new System.Windows.Forms.GroupBox();
            this.lblNoiseThresholdWidget1_1000MHz = new System.Windows.Forms.Label();
            this.etbNoiseThresholdWidget1_1000kHz = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbNoiseThresholdWidget0_750kHz = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbNoiseThresholdWidget0_1000kHz = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblNoiseThresholdWidget0_750MHz = new System.Windows.Forms.Label();
            this.lblNoiseThresholdWidget0_1000MHz = new System.Windows.Forms.Label();
            this.lblNoiseThresholdWidget1_750MHz = new System.Windows.Forms.Label();
            this.etbNoiseThresholdWidget1_750kHz = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.gbLINLEDIntensity = new System.Windows.Forms.GroupBox();
            this.etbLedInitialIntensity = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etblblLedIntensityPercentageBoosted = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblLedInitialIntensity = new System.Windows.Forms.Label();
            this.lblLedIntensitypercentageBoosted = new System.Windows.Forms.Label();
            this.lblLedIntensityPercentage = new System.Windows.Forms.Label();
            this.etbLedIntensityPercentage = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.etbKeyboardTimeoutMicroswitchTouchAllowed = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbVirtualEnduranceKeyTimeout = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbKeyboardTimeoutTouchHovering = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbKeyboardTimeoutLongClick = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbVirtualSKeyTimeout = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbKeyboardTimeoutMultiClick = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblVirtualSKeyTimeout = new System.Windows.Forms.Label();
            this.lblKeyboardTimeoutMultiClick = new System.Windows.Forms.Label();
            this.lblVirtualEnduranceKeyTimeout = new System.Windows.Forms.Label();
            this.lblKeyboardTimeoutLongClick = new System.Windows.Forms.Label();
            this.lblKeyboardTimeoutTouchHovering = new System.Windows.Forms.Label();
            this.lblKeyboardTimeoutMicroswitchTouchAllowed = new System.Windows.Forms.Label();
            this.gbLINActivityTimeOut = new System.Windows.Forms.GroupBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.lblActivityTimeoutBOOT = new System.Windows.Forms.Label();
            this.etbActivityTimeoutBOOT = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbActivityTimeoutSHOWING_UI = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbActivityTimeoutCAPSENSE = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbActivityTimeoutAWAKEN_UART = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbActivityTimeoutAWAKEN_LIN = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbActivityTimeoutUART_LIN_COMM = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbActivityTimeoutKEYPRESSED = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblActivityTimeoutCAPSENSE = new System.Windows.Forms.Label();
            this.lblActivityTimeoutSHOWING_UI = new System.Windows.Forms.Label();
            this.lblActivityTimeoutKEYPRESSED = new System.Windows.Forms.Label();
            this.lblActivityTimeoutUART_LIN_COMM = new System.Windows.Forms.Label();
            this.lblActivityTimeoutAWAKEN_LIN = new System.Windows.Forms.Label();
            this.lblActivityTimeoutAWAKEN_UART = new System.Windows.Forms.Label();
            this.tbCapsense = new System.Windows.Forms.TabPage();
            this.etbStrategyWhenNoiseAboveThreshold = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblStrategyWhenNoiseAboveThreshold = new System.Windows.Forms.Label();
            this.etbDriveEvenIfAdditionalTolerance = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbNoiseLevelThreshold = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbLockCollectingDurationCycle = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbLockStartCollectingCycle = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbDriveEvenIfMissingTolerance = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbMinReportMaskCnt = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblDriveEvenIfMissingTolerance = new System.Windows.Forms.Label();
            this.lblMinReportMaskCnt = new System.Windows.Forms.Label();
            this.lblNoiseLevelThreshold = new System.Windows.Forms.Label();
            this.lblLockStartCollectingCycle = new System.Windows.Forms.Label();
            this.lblLockCollectingDurationCycle = new System.Windows.Forms.Label();
            this.lblDriveEvenIfAdditionalTolerance = new System.Windows.Forms.Label();
            this.etbReportHistoryLength = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblReportHistoryLength = new System.Windows.Forms.Label();
            this.lblAboveThresholdHistoryLength = new System.Windows.Forms.Label();
            this.etbMinRealStateBitCnt = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblMinRealStateBitCnt = new System.Windows.Forms.Label();
            this.etbRealStateHistoryLength = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbAboveThresholdHistoryLength = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbMinAboveThresholdHystBitCnt = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblRealStateHistoryLength = new System.Windows.Forms.Label();
            this.etbMinAboveThresholdHistoryBitCnt = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbAboveThresholdHystHistoryLength = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblMinAboveThresholdHystBitCnt = new System.Windows.Forms.Label();
            this.lblMinAboveThresholdHistoryBitCnt = new System.Windows.Forms.Label();
            this.lblAboveThresholdHystHistoryLength = new System.Windows.Forms.Label();
            this.cbApplyCorrectionOnlyAboveNoiseThreshold = new System.Windows.Forms.CheckBox();
            this.cbEmptyAllCapSenseBuffersAfterRelease = new System.Windows.Forms.CheckBox();
            this.cbDriveDuringLockSampling = new System.Windows.Forms.CheckBox();
            this.cbDriveBeforeLockSampling = new System.Windows.Forms.CheckBox();
            this.cbApplyCorrectionFactorWhenHeavyNoise = new System.Windows.Forms.CheckBox();
            this.tbGestureArea = new System.Windows.Forms.TabPage();
            this.etbGestureAreaRequiredTotalDistance = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbGestureAreaMaxChangeBetweenMeasurements = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbGestureAreaMinimalNumberOfSamples = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.gbGestureAreaListViewView = new System.Windows.Forms.GroupBox();
            this.rbGestureAreaList = new System.Windows.Forms.RadioButton();
            this.rbGestureAreaGroup = new System.Windows.Forms.RadioButton();
            this.etbGestureAreaFinishTimeout10ms = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.btnGestureAreaModify = new System.Windows.Forms.Button();
            this.lblGestureAreaMaxChangeBetweenMeasurements = new System.Windows.Forms.Label();
            this.lvGestureAreaList = new System.Windows.Forms.ListView();
            this.lblGestureAreaRequiredTotalDistance = new System.Windows.Forms.Label();
            this.btnGestureAreaClear = new System.Windows.Forms.Button();
            this.lblGestureAreaMinimalNumberOfSamples = new System.Windows.Forms.Label();
            this.elbGestureArea = new GarroVik.UserControls.EnhancedLabel();
            this.lblGestureAreaFinishTimeout10ms = new System.Windows.Forms.Label();
            this.btnGestureAreaRemove = new System.Windows.Forms.Button();
            this.etbGestureAreaTopLeftX1 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.button1 = new System.Windows.Forms.Button();
            this.btnGestureAreaNew = new System.Windows.Forms.Button();
            this.btnGestureAreaAdd = new System.Windows.Forms.Button();
            this.etbGestureAreaBottomRightY2 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbGestureAreaBottomRightX2 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblGestureAreaHeight = new System.Windows.Forms.Label();
            this.etbGestureAreaTopLeftY1 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblGestureAreaWidth = new System.Windows.Forms.Label();
            this.lblGestureAreaTopLeftY1 = new System.Windows.Forms.Label();
            this.etbGestureAreaHeight = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblGestureAreaTopLeftX1 = new System.Windows.Forms.Label();
            this.etbGestureAreaWidth = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblGestureAreaBottomRightX2 = new System.Windows.Forms.Label();
            this.label10 = new System.Windows.Forms.Label();
            this.lblGestureAreaBottomRightY2 = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.lblGestureArea = new System.Windows.Forms.Label();
            this.tbCorrectionFactWidget0 = new System.Windows.Forms.TabPage();
            this.label14 = new System.Windows.Forms.Label();
            this.gbCorrectionFactorWidget0 = new System.Windows.Forms.GroupBox();
            this.etbCorr0_1_11 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_1_12 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_12 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_11 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_12 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_11 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_6 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_8 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_7 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_1_6 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_1_8 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_1_7 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_6 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_8 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_7 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_3 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_5 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_4 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_1_3 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_1_5 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_1_4 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_3 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_5 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_4 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_1_9 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_1_10 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_10 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_9 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_10 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_9 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_0 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_2 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_2_1 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_1_0 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_1_2 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_1_1 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_0 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_2 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr0_0_1 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.enhancedDrawingArea1 = new GarroVik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.tbCorrectionFactWidget1 = new System.Windows.Forms.TabPage();
            this.label15 = new System.Windows.Forms.Label();
            this.gbCorrectionFactorWidget1 = new System.Windows.Forms.GroupBox();
            this.etbCorr1_4_10 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_3_10 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_0_10 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_2_10 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_1_10 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_4_9 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_4_8 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_3_9 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_3_8 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_2_9 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_2_8 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_1_9 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_1_8 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_0_9 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_0_8 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_4_5 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_4_7 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_4_6 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_3_5 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_3_7 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_3_6 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_2_5 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_2_7 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_2_6 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_1_5 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_1_7 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_1_6 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_0_5 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_0_7 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_0_6 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_4_4 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_4_3 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_3_4 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_3_3 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_2_4 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_2_3 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_1_4 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_1_3 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_0_4 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_0_3 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_4_0 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_4_2 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_4_1 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_3_0 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_3_2 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_3_1 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_2_0 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_2_2 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_2_1 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_1_0 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_1_2 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_1_1 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_0_0 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_0_2 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbCorr1_0_1 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.enhancedDrawingArea2 = new GarroVik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.lblHintText = new System.Windows.Forms.Label();
            this.gbListViewView = new System.Windows.Forms.GroupBox();
            this.rbList = new System.Windows.Forms.RadioButton();
            this.rbGroup = new System.Windows.Forms.RadioButton();
            this.lblHint = new System.Windows.Forms.Label();
            this.btnModify = new System.Windows.Forms.Button();
            this.btnClear = new System.Windows.Forms.Button();
            this.lvButtonList = new System.Windows.Forms.ListView();
            this.btnRemove = new System.Windows.Forms.Button();
            this.btnNew = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.elbButtonList = new GarroVik.UserControls.EnhancedLabel();
            this.gbNewButton = new System.Windows.Forms.GroupBox();
            this.etbTopLeftX1 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.pbButton = new System.Windows.Forms.PictureBox();
            this.cmbFunctionSelector = new System.Windows.Forms.ComboBox();
            this.btnButton = new System.Windows.Forms.Button();
            this.lblButton = new System.Windows.Forms.Label();
            this.lblHeightSpot = new System.Windows.Forms.Label();
            this.lblWidthSpot = new System.Windows.Forms.Label();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.etbHeight = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbWidth = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblLeftTopSpot = new System.Windows.Forms.Label();
            this.lblRightBottomSpot = new System.Windows.Forms.Label();
            this.lblY2 = new System.Windows.Forms.Label();
            this.lblX2 = new System.Windows.Forms.Label();
            this.lblX1 = new System.Windows.Forms.Label();
            this.lblY1 = new System.Windows.Forms.Label();
            this.etbTopLeftY1 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbBottomRightX2 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.etbBottomRightY2 = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.lblButtonlBackground = new System.Windows.Forms.Label();
            this.lblPercentage = new System.Windows.Forms.Label();
            this.lblDeviceCount = new System.Windows.Forms.Label();
            this.gbLine = new System.Windows.Forms.GroupBox();
            this.btnTest = new System.Windows.Forms.Button();
            this.btnTest2 = new System.Windows.Forms.Button();
            this.lblResults = new System.Windows.Forms.Label();
            this.epbProgress = new GarroVik.UserControls.EnhancedProgressbar();
            this.pbLD = new System.Windows.Forms.PictureBox();
            this.pbHSTouch2 = new System.Windows.Forms.PictureBox();
            this.pbHSTouch1 = new System.Windows.Forms.PictureBox();
            this.InnerEnhancedTextbox = new GarroVik.UserControls.EnhancedTextbox(this.components);
            this.sbStatusBar.SuspendLayout();
            this.mnuMainMenuStrip.SuspendLayout();
            this.MainToolStrip.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.scMainSplitContainer)).BeginInit();
            this.scMainSplitContainer.Panel1.SuspendLayout();
            this.scMainSplitContainer.Panel2.SuspendLayout();
            this.scMainSplitContainer.SuspendLayout();
            this.pnlView.SuspendLayout();
            this.pnlDisplay.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbDisplay)).BeginInit();
            this.gbPanel.SuspendLayout();
            this.gbTypeSelector.SuspendLayout();
            this.pnlControl.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.scBottomSplitContainer)).BeginInit();
            this.scBottomSplitContainer.Panel1.SuspendLayout();
            this.scBottomSplitContainer.Panel2.SuspendLayout();
            this.scBottomSplitContainer.SuspendLayout();
            this.etcParameter.SuspendLayout();
            this.tbTouch.SuspendLayout();
            this.gbKeyLock.SuspendLayout();
            this.gbImmunityParameter.SuspendLayout();
            this.tbTouchUI.SuspendLayout();
            this.etcTouchLINParameter.SuspendLayout();
            this.tbGeneralParameter.SuspendLayout();
            this.gbKeylock_TOUCHUI.SuspendLayout();
            this.gbLINNoiseThreshold.SuspendLayout();
            this.gbLINLEDIntensity.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.gbLINActivityTimeOut.SuspendLayout();
            this.tbCapsense.SuspendLayout();
            this.tbGestureArea.SuspendLayout();
            this.gbGestureAreaListViewView.SuspendLayout();
            this.tbCorrectionFactWidget0.SuspendLayout();
            this.gbCorrectionFactorWidget0.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.tbCorrectionFactWidget1.SuspendLayout();
            this.gbCorrectionFactorWidget1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            this.gbListViewView.SuspendLayout();
            this.gbNewButton.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLD)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbHSTouch2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbHSTouch1)).BeginInit();
            this.SuspendLayout();
            // 
            // sbStatusBar
            // 
            this.sbStatusBar.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ToolStripDropDownButtonConnected,
            this.ToolStripStatusLabelControlbox,
            this.ToolStripStatusLabelUsingText,
            this.ToolStripStatusLabelConfigRev,
            this.ToolStripInfo,
            this.ToolStripStatusCOMPort});
            this.sbStatusBar.Location = new System.Drawing.Point(0, 939);
            this.sbStatusBar.Name = "sbStatusBar";
            this.sbStatusBar.Size = new System.Drawing.Size(1079, 22);
            this.sbStatusBar.TabIndex = 2;
            this.sbStatusBar.Text = "StatusBar";
            // 
            // ToolStripDropDownButtonConnected
            // 
            this.ToolStripDropDownButtonConnected.BackColor = System.Drawing.SystemColors.Control;
            this.ToolStripDropDownButtonConnected.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.ToolStripDropDownButtonConnected.Image = ((System.Drawing.Image)(resources.GetObject("ToolStripDropDownButtonConnected.Image")));
            this.ToolStripDropDownButtonConnected.ImageTransparentColor = Color.Magenta;
            this.ToolStripDropDownButtonConnected.Name = "ToolStripDropDownButtonConnected";
            this.ToolStripDropDownButtonConnected.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never;
            this.ToolStripDropDownButtonConnected.ShowDropDownArrow = false;
            this.ToolStripDropDownButtonConnected.Size = new System.Drawing.Size(20, 20);
            this.ToolStripDropDownButtonConnected.Text = "ToolStripDropDownButton1";
            this.ToolStripDropDownButtonConnected.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.ToolStripDropDownButtonConnected.Click += new System.EventHandler(this.ToolStripDropDownButtonConnected_Click);
            // 
            // ToolStripStatusLabelControlbox
            // 
            this.ToolStripStatusLabelControlbox.BackColor = System.Drawing.SystemColors.Control;
            this.ToolStripStatusLabelControlbox.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner;
            this.ToolStripStatusLabelControlbox.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.ToolStripStatusLabelControlbox.Margin = new System.Windows.Forms.Padding(0, 4, 0, 2);
            this.ToolStripStatusLabelControlbox.Name = "ToolStripStatusLabelControlbox";
            this.ToolStripStatusLabelControlbox.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never;
            this.ToolStripStatusLabelControlbox.Size = new System.Drawing.Size(86, 16);
            this.ToolStripStatusLabelControlbox.Text = "HSTouch 0.1.0";
            this.ToolStripStatusLabelControlbox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ToolStripStatusLabelUsingText
            // 
            this.ToolStripStatusLabelUsingText.BackColor = System.Drawing.SystemColors.Control;
            this.ToolStripStatusLabelUsingText.Margin = new System.Windows.Forms.Padding(15, 3, 0, 2);
            this.ToolStripStatusLabelUsingText.Name = "ToolStripStatusLabelUsingText";
            this.ToolStripStatusLabelUsingText.Size = new System.Drawing.Size(0, 17);
            // 
            // ToolStripStatusLabelConfigRev
            // 
            this.ToolStripStatusLabelConfigRev.BackColor = System.Drawing.SystemColors.Control;
            this.ToolStripStatusLabelConfigRev.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.ToolStripStatusLabelConfigRev.ForeColor = Color.Blue;
            this.ToolStripStatusLabelConfigRev.Margin = new System.Windows.Forms.Padding(-2, 3, 0, 2);
            this.ToolStripStatusLabelConfigRev.Name = "ToolStripStatusLabelConfigRev";
            this.ToolStripStatusLabelConfigRev.Size = new System.Drawing.Size(0, 17);
            // 
            // ToolStripInfo
            // 
            this.ToolStripInfo.BackColor = System.Drawing.SystemColors.Control;
            this.ToolStripInfo.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedOuter;
            this.ToolStripInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.ToolStripInfo.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.ToolStripInfo.ForeColor = Color.MidnightBlue;
            this.ToolStripInfo.Margin = new System.Windows.Forms.Padding(25, 3, 0, 2);
            this.ToolStripInfo.Name = "ToolStripInfo";
            this.ToolStripInfo.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never;
            this.ToolStripInfo.Size = new System.Drawing.Size(874, 17);
            this.ToolStripInfo.Spring = true;
            this.ToolStripInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ToolStripStatusCOMPort
            // 
            this.ToolStripStatusCOMPort.BackColor = System.Drawing.SystemColors.Control;
            this.ToolStripStatusCOMPort.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner;
            this.ToolStripStatusCOMPort.Margin = new System.Windows.Forms.Padding(0, 4, 0, 2);
            this.ToolStripStatusCOMPort.Name = "ToolStripStatusCOMPort";
            this.ToolStripStatusCOMPort.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never;
            this.ToolStripStatusCOMPort.Size = new System.Drawing.Size(44, 16);
            this.ToolStripStatusCOMPort.Text = "COM 2";
            this.ToolStripStatusCOMPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mnuMainMenuStrip
            // 
            this.mnuMainMenuStrip.BackColor = Color.WhiteSmoke;
            this.mnuMainMenuStrip.GripMargin = new System.Windows.Forms.Padding(2);
            this.mnuMainMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.FileMainMenuItem,
            this.InterfaceMainMenuItem,
            this.OptionsMainMenuItem,
            this.FlashMainMenuItem,
            this.InfoMainMenuItem,
            this.WindowTopMostToolStripMenuItem});
            this.mnuMainMenuStrip.Location = new System.Drawing.Point(0, 0);
            this.mnuMainMenuStrip.Name = "mnuMainMenuStrip";
            this.mnuMainMenuStrip.Padding = new System.Windows.Forms.Padding(6, 2, 0, 3);
            this.mnuMainMenuStrip.ShowItemToolTips = true;
            this.mnuMainMenuStrip.Size = new System.Drawing.Size(1079, 25);
            this.mnuMainMenuStrip.TabIndex = 0;
            this.mnuMainMenuStrip.Text = "MenuStripMainMenu";
            // 
            // FileMainMenuItem
            // 
            this.FileMainMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.NewMainMenuItem,
            this.OpenMainSubMenuItem,
            this.SaveMainSubMenuItem,
            this.SaveAsMainSubMenuItem,
            this.ToolStripSeparator4,
            this.RecentFilesSubMenuItem,
            this.ToolStripSeparator5,
            this.UploadMainSubMenuItem,
            this.DownloadMainSubMenuItem,
            this.VerifyStripMenuItem,
            this.toolStripSeparator8,
            this.CloseMainSubMenuItem});
            this.FileMainMenuItem.Name = "FileMainMenuItem";
            this.FileMainMenuItem.Size = new System.Drawing.Size(37, 20);
            this.FileMainMenuItem.Text = "File";
            // 
            // NewMainMenuItem
            // 
            this.NewMainMenuItem.Name = "NewMainMenuItem";
            this.NewMainMenuItem.Size = new System.Drawing.Size(153, 22);
            this.NewMainMenuItem.Text = "New";
            this.NewMainMenuItem.Click += new System.EventHandler(this.NewMainMenuItem_Click);
            // 
            // OpenMainSubMenuItem
            // 
            this.OpenMainSubMenuItem.Name = "OpenMainSubMenuItem";
            this.OpenMainSubMenuItem.Size = new System.Drawing.Size(153, 22);
            this.OpenMainSubMenuItem.Text = "Open...";
            this.OpenMainSubMenuItem.Click += new System.EventHandler(this.OpenMainSubMenuItem_Click);
            // 
            // SaveMainSubMenuItem
            // 
            this.SaveMainSubMenuItem.Name = "SaveMainSubMenuItem";
            this.SaveMainSubMenuItem.Size = new System.Drawing.Size(153, 22);
            this.SaveMainSubMenuItem.Text = "Save";
            this.SaveMainSubMenuItem.Click += new System.EventHandler(this.SaveMainSubMenuItem_Click);
            // 
            // SaveAsMainSubMenuItem
            // 
            this.SaveAsMainSubMenuItem.Name = "SaveAsMainSubMenuItem";
            this.SaveAsMainSubMenuItem.Size = new System.Drawing.Size(153, 22);
            this.SaveAsMainSubMenuItem.Text = "Save As...";
            this.SaveAsMainSubMenuItem.Click += new System.EventHandler(this.SaveAsMainSubMenuItem_Click);
            // 
            // ToolStripSeparator4
            // 
            this.ToolStripSeparator4.Name = "ToolStripSeparator4";
            this.ToolStripSeparator4.Size = new System.Drawing.Size(150, 6);
            // 
            // RecentFilesSubMenuItem
            // 
            this.RecentFilesSubMenuItem.Name = "RecentFilesSubMenuItem";
            this.RecentFilesSubMenuItem.Size = new System.Drawing.Size(153, 22);
            this.RecentFilesSubMenuItem.Text = "Recent";
            // 
            // ToolStripSeparator5
            // 
            this.ToolStripSeparator5.Name = "ToolStripSeparator5";
            this.ToolStripSeparator5.Size = new System.Drawing.Size(150, 6);
            // 
            // UploadMainSubMenuItem
            // 
            this.UploadMainSubMenuItem.Name = "UploadMainSubMenuItem";
            this.UploadMainSubMenuItem.ShortcutKeyDisplayString = "";
            this.UploadMainSubMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F10;
            this.UploadMainSubMenuItem.Size = new System.Drawing.Size(153, 22);
            this.UploadMainSubMenuItem.Text = "Upload";
            this.UploadMainSubMenuItem.Click += new System.EventHandler(this.UploadMainSubMenuItem_Click);
            // 
            // DownloadMainSubMenuItem
            // 
            this.DownloadMainSubMenuItem.Name = "DownloadMainSubMenuItem";
            this.DownloadMainSubMenuItem.ShortcutKeyDisplayString = "";
            this.DownloadMainSubMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F11;
            this.DownloadMainSubMenuItem.Size = new System.Drawing.Size(153, 22);
            this.DownloadMainSubMenuItem.Text = "Download";
            this.DownloadMainSubMenuItem.Click += new System.EventHandler(this.DownloadMainSubMenuItem_Click);
            // 
            // VerifyStripMenuItem
            // 
            this.VerifyStripMenuItem.Name = "VerifyStripMenuItem";
            this.VerifyStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F12;
            this.VerifyStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.VerifyStripMenuItem.Text = "Verify";
            this.VerifyStripMenuItem.Click += new System.EventHandler(this.VerifyStripMenuItem_Click);
            // 
            // toolStripSeparator8
            // 
            this.toolStripSeparator8.Name = "toolStripSeparator8";
            this.toolStripSeparator8.Size = new System.Drawing.Size(150, 6);
            // 
            // CloseMainSubMenuItem
            // 
            this.CloseMainSubMenuItem.Name = "CloseMainSubMenuItem";
            this.CloseMainSubMenuItem.Size = new System.Drawing.Size(153, 22);
            this.CloseMainSubMenuItem.Text = "Exit";
            this.CloseMainSubMenuItem.Click += new System.EventHandler(this.CloseMainSubMenuItem_Click);
            // 
            // InterfaceMainMenuItem
            // 
            this.InterfaceMainMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.CloseCOMMainSubMenuItem,
            this.OpenCOMMainSubMenuItem,
            this.ToggleCOMMainSubMenuItem,
            this.ReinitComPortToolStripSeparator,
            this.ReInitComPortsMenuItem,
            this.ReInitComPortsDevconMenuItem,
            this.ToolStripMenuItem1});
            this.InterfaceMainMenuItem.Name = "InterfaceMainMenuItem";
            this.InterfaceMainMenuItem.Size = new System.Drawing.Size(65, 20);
            this.InterfaceMainMenuItem.Text = "Interface";
            this.InterfaceMainMenuItem.Click += new System.EventHandler(this.InterfaceMainMenuItem_Click);
            // 
            // CloseCOMMainSubMenuItem
            // 
            this.CloseCOMMainSubMenuItem.Name = "CloseCOMMainSubMenuItem";
            this.CloseCOMMainSubMenuItem.Size = new System.Drawing.Size(223, 22);
            this.CloseCOMMainSubMenuItem.Tag = "true";
            this.CloseCOMMainSubMenuItem.Text = "Close COM-Port";
            this.CloseCOMMainSubMenuItem.Click += new System.EventHandler(this.CloseCOMMainSubMenuItem_Click);
            // 
            // OpenCOMMainSubMenuItem
            // 
            this.OpenCOMMainSubMenuItem.Name = "OpenCOMMainSubMenuItem";
            this.OpenCOMMainSubMenuItem.Size = new System.Drawing.Size(223, 22);
            this.OpenCOMMainSubMenuItem.Tag = "true";
            this.OpenCOMMainSubMenuItem.Text = "Open COM-Port";
            this.OpenCOMMainSubMenuItem.Visible = false;
            this.OpenCOMMainSubMenuItem.Click += new System.EventHandler(this.OpenCOMMainSubMenuItem_Click);
            // 
            // ToggleCOMMainSubMenuItem
            // 
            this.ToggleCOMMainSubMenuItem.Name = "ToggleCOMMainSubMenuItem";
            this.ToggleCOMMainSubMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F5;
            this.ToggleCOMMainSubMenuItem.Size = new System.Drawing.Size(223, 22);
            this.ToggleCOMMainSubMenuItem.Tag = "true";
            this.ToggleCOMMainSubMenuItem.Text = "Open/Close COM-Port";
            this.ToggleCOMMainSubMenuItem.Visible = false;
            this.ToggleCOMMainSubMenuItem.Click += new System.EventHandler(this.ToggleCOMMainSubMenuItem_Click);
            // 
            // ReinitComPortToolStripSeparator
            // 
            this.ReinitComPortToolStripSeparator.Name = "ReinitComPortToolStripSeparator";
            this.ReinitComPortToolStripSeparator.Size = new System.Drawing.Size(220, 6);
            this.ReinitComPortToolStripSeparator.Tag = "true";
            // 
            // ReInitComPortsMenuItem
            // 
            this.ReInitComPortsMenuItem.Name = "ReInitComPortsMenuItem";
            this.ReInitComPortsMenuItem.Size = new System.Drawing.Size(223, 22);
            this.ReInitComPortsMenuItem.Tag = "true";
            this.ReInitComPortsMenuItem.Text = "Reinit COM ports";
            this.ReInitComPortsMenuItem.Click += new System.EventHandler(this.ReInitComPortsMenuItem_Click);
            // 
            // ReInitComPortsDevconMenuItem
            // 
            this.ReInitComPortsDevconMenuItem.Name = "ReInitComPortsDevconMenuItem";
            this.ReInitComPortsDevconMenuItem.Size = new System.Drawing.Size(223, 22);
            this.ReInitComPortsDevconMenuItem.Tag = "true";
            this.ReInitComPortsDevconMenuItem.Text = "Reinit COM ports (DEVCON)";
            this.ReInitComPortsDevconMenuItem.Visible = false;
            this.ReInitComPortsDevconMenuItem.Click += new System.EventHandler(this.ReInitComPortsDevconMenuItem_Click);
            // 
            // ToolStripMenuItem1
            // 
            this.ToolStripMenuItem1.Name = "ToolStripMenuItem1";
            this.ToolStripMenuItem1.Size = new System.Drawing.Size(220, 6);
            this.ToolStripMenuItem1.Tag = "true";
            // 
            // OptionsMainMenuItem
            // 
            this.OptionsMainMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.EnableAdvancedSettingsToolStripMenuItem,
            this.EnableImmunityParametertoolStripMenuItem});
            this.OptionsMainMenuItem.Name = "OptionsMainMenuItem";
            this.OptionsMainMenuItem.Size = new System.Drawing.Size(61, 20);
            this.OptionsMainMenuItem.Text = "Options";
            // 
            // EnableAdvancedSettingsToolStripMenuItem
            // 
            this.EnableAdvancedSettingsToolStripMenuItem.CheckOnClick = true;
            this.EnableAdvancedSettingsToolStripMenuItem.Name = "EnableAdvancedSettingsToolStripMenuItem";
            this.EnableAdvancedSettingsToolStripMenuItem.Size = new System.Drawing.Size(264, 22);
            this.EnableAdvancedSettingsToolStripMenuItem.Text = "Enable/Disable Sensitivity Settings";
            this.EnableAdvancedSettingsToolStripMenuItem.Click += new System.EventHandler(this.EnableAdvancedSettingsToolStripMenuItem_Click);
            // 
            // EnableImmunityParametertoolStripMenuItem
            // 
            this.EnableImmunityParametertoolStripMenuItem.CheckOnClick = true;
            this.EnableImmunityParametertoolStripMenuItem.Name = "EnableImmunityParametertoolStripMenuItem";
            this.EnableImmunityParametertoolStripMenuItem.Size = new System.Drawing.Size(264, 22);
            this.EnableImmunityParametertoolStripMenuItem.Text = "Enable/Disable Immunity Parameter";
            this.EnableImmunityParametertoolStripMenuItem.Click += new System.EventHandler(this.EnableImmunityParametertoolStripMenuItem_Click);
            // 
            // FlashMainMenuItem
            // 
            this.FlashMainMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.OpenFlashFileToolStripMenuItem,
            this.FlashRecentFilesToolStripMenuItem,
            this.FlashImageFileInfoToolStripMenuItem,
            this.toolStripSeparator1,
            this.FlashFirmwareToolStripMenuItem,
            this.FlashDownloadToolStripMenuItem,
            this.FlashContinuousToolStripMenuItem});
            this.FlashMainMenuItem.Name = "FlashMainMenuItem";
            this.FlashMainMenuItem.Size = new System.Drawing.Size(68, 20);
            this.FlashMainMenuItem.Text = "FlashTool";
            // 
            // OpenFlashFileToolStripMenuItem
            // 
            this.OpenFlashFileToolStripMenuItem.Name = "OpenFlashFileToolStripMenuItem";
            this.OpenFlashFileToolStripMenuItem.Size = new System.Drawing.Size(292, 22);
            this.OpenFlashFileToolStripMenuItem.Text = "Open Flash Image File";
            this.OpenFlashFileToolStripMenuItem.Click += new System.EventHandler(this.OpenFlashFileToolStripMenuItem_Click);
            // 
            // FlashRecentFilesToolStripMenuItem
            // 
            this.FlashRecentFilesToolStripMenuItem.Name = "FlashRecentFilesToolStripMenuItem";
            this.FlashRecentFilesToolStripMenuItem.Size = new System.Drawing.Size(292, 22);
            this.FlashRecentFilesToolStripMenuItem.Text = "Recent";
            // 
            // FlashImageFileInfoToolStripMenuItem
            // 
            this.FlashImageFileInfoToolStripMenuItem.Enabled = false;
            this.FlashImageFileInfoToolStripMenuItem.Name = "FlashImageFileInfoToolStripMenuItem";
            this.FlashImageFileInfoToolStripMenuItem.Size = new System.Drawing.Size(292, 22);
            this.FlashImageFileInfoToolStripMenuItem.Text = "Flash Image File Info";
            this.FlashImageFileInfoToolStripMenuItem.Click += new System.EventHandler(this.FlashImageFileInfoToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(289, 6);
            // 
            // FlashFirmwareToolStripMenuItem
            // 
            this.FlashFirmwareToolStripMenuItem.Name = "FlashFirmwareToolStripMenuItem";
            this.FlashFirmwareToolStripMenuItem.Size = new System.Drawing.Size(292, 22);
            this.FlashFirmwareToolStripMenuItem.Text = "Flash Firmware";
            this.FlashFirmwareToolStripMenuItem.Click += new System.EventHandler(this.FlashFirmwareToolStripMenuItem_Click);
            // 
            // FlashDownloadToolStripMenuItem
            // 
            this.FlashDownloadToolStripMenuItem.Name = "FlashDownloadToolStripMenuItem";
            this.FlashDownloadToolStripMenuItem.Size = new System.Drawing.Size(292, 22);
            this.FlashDownloadToolStripMenuItem.Text = "Flash Firmware And Download Parameter";
            this.FlashDownloadToolStripMenuItem.Visible = false;
            this.FlashDownloadToolStripMenuItem.Click += new System.EventHandler(this.FlashDownloadToolStripMenuItem_Click);
            // 
            // FlashContinuousToolStripMenuItem
            // 
            this.FlashContinuousToolStripMenuItem.CheckOnClick = true;
            this.FlashContinuousToolStripMenuItem.Name = "FlashContinuousToolStripMenuItem";
            this.FlashContinuousToolStripMenuItem.Size = new System.Drawing.Size(292, 22);
            this.FlashContinuousToolStripMenuItem.Text = "Set Continuous Mode";
            this.FlashContinuousToolStripMenuItem.Visible = false;
            // 
            // InfoMainMenuItem
            // 
            this.InfoMainMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.HelpMainMenuItem,
            this.ToolStripSeparator2,
            this.AboutMainSubMenuItem});
            this.InfoMainMenuItem.Name = "InfoMainMenuItem";
            this.InfoMainMenuItem.Size = new System.Drawing.Size(40, 20);
            this.InfoMainMenuItem.Text = "Info";
            // 
            // HelpMainMenuItem
            // 
            this.HelpMainMenuItem.Name = "HelpMainMenuItem";
            this.HelpMainMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(((System.Windows.Forms.Keys.H | System.Windows.Forms.Keys.Shift) 
            | System.Windows.Forms.Keys.Control)));
            this.HelpMainMenuItem.ShowShortcutKeys = false;
            this.HelpMainMenuItem.Size = new System.Drawing.Size(109, 22);
            this.HelpMainMenuItem.Text = "Help";
            this.HelpMainMenuItem.Click += new System.EventHandler(this.HelpMainMenuItem_Click);
            // 
            // ToolStripSeparator2
            // 
            this.ToolStripSeparator2.Name = "ToolStripSeparator2";
            this.ToolStripSeparator2.Size = new System.Drawing.Size(106, 6);
            // 
            // AboutMainSubMenuItem
            // 
            this.AboutMainSubMenuItem.Name = "AboutMainSubMenuItem";
            this.AboutMainSubMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(((System.Windows.Forms.Keys.I | System.Windows.Forms.Keys.Shift) 
            | System.Windows.Forms.Keys.Control)));
            this.AboutMainSubMenuItem.ShowShortcutKeys = false;
            this.AboutMainSubMenuItem.Size = new System.Drawing.Size(109, 22);
            this.AboutMainSubMenuItem.Text = "About...";
            this.AboutMainSubMenuItem.Click += new System.EventHandler(this.AboutMainSubMenuItem_Click);
            // 
            // WindowTopMostToolStripMenuItem
            // 
            this.WindowTopMostToolStripMenuItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.WindowTopMostToolStripMenuItem.AutoToolTip = true;
            this.WindowTopMostToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("WindowTopMostToolStripMenuItem.Image")));
            this.WindowTopMostToolStripMenuItem.Margin = new System.Windows.Forms.Padding(-5, 0, 0, 0);
            this.WindowTopMostToolStripMenuItem.Name = "WindowTopMostToolStripMenuItem";
            this.WindowTopMostToolStripMenuItem.Size = new System.Drawing.Size(69, 20);
            this.WindowTopMostToolStripMenuItem.Text = "V.0.0.0";
            this.WindowTopMostToolStripMenuItem.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage;
            this.WindowTopMostToolStripMenuItem.ToolTipText = "stay on top / undo \'stay on top\'";
            this.WindowTopMostToolStripMenuItem.Click += new System.EventHandler(this.WindowTopMostToolStripMenuItem_Click);
            // 
            // pnlToolBarPanel
            // 
            this.pnlToolBarPanel.BackColor = Color.Orange;
            this.pnlToolBarPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlToolBarPanel.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.pnlToolBarPanel.Location = new System.Drawing.Point(0, 25);
            this.pnlToolBarPanel.Name = "pnlToolBarPanel";
            this.pnlToolBarPanel.Size = new System.Drawing.Size(1079, 3);
            this.pnlToolBarPanel.TabIndex = C_MAX_NUMBER_OF_BUTTONS;
            // 
            // MainToolStrip
            // 
            this.MainToolStrip.BackColor = Color.WhiteSmoke;
            this.MainToolStrip.Dock = System.Windows.Forms.DockStyle.None;
            this.MainToolStrip.GripMargin = new System.Windows.Forms.Padding(2, 0, 2, 2);
            this.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.MainToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ToolStripSeparator3,
            this.HSFamilyTypeToolStripLabel,
            this.cmbHSType,
            this.ParameterStructureVersionToolStripLabel,
            this.cmbParameterStructureVersion,
            this.toolStripSeparator10,
            this.NewToolStripButton,
            this.OpenToolStripButton,
            this.SaveToolStripButton,
            this.SaveAsToolStripButton,
            this.toolStripSeparator,
            this.CutToolStripButton,
            this.CopyToolStripButton,
            this.PasteToolStripButton,
            this.FlashToolStripSeparator,
            this.OpenFlashFileToolStripButton,
            this.FlashFirmwareToolStripButton,
            this.FlashDownloadToolStripButton,
            this.toolStripSeparator7,
            this.UploadToolStripButton,
            this.DownloadToolStripButton,
            this.CTRevLabel,
            this.VerifyStripButton,
            this.ToolStripSeparator9,
            this.HelpToolStripButton,
            this.ToolStripSeparator6,
            this.CreateToolStripButton,
            this.RenameToolStripButton,
            this.DuplicateToolStripButton,
            this.DeleteToolStripButton,
            this.toolStripSeparator11});
            this.MainToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow;
            this.MainToolStrip.Location = new System.Drawing.Point(300, 0);
            this.MainToolStrip.Name = "MainToolStrip";
            this.MainToolStrip.Size = new System.Drawing.Size(906, 25);
            this.MainToolStrip.TabIndex = 1;
            this.MainToolStrip.Text = "MainToolStrip";
            // 
            // ToolStripSeparator3
            // 
            this.ToolStripSeparator3.Margin = new System.Windows.Forms.Padding(0, 0, 5, 0);
            this.ToolStripSeparator3.Name = "ToolStripSeparator3";
            this.ToolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // HSFamilyTypeToolStripLabel
            // 
            this.HSFamilyTypeToolStripLabel.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, 0);
            this.HSFamilyTypeToolStripLabel.Name = "HSFamilyTypeToolStripLabel";
            this.HSFamilyTypeToolStripLabel.Size = new System.Drawing.Size(90, 22);
            this.HSFamilyTypeToolStripLabel.Text = "HS Family Type:";
            // 
            // cmbHSType
            // 
            this.cmbHSType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbHSType.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cmbHSType.ForeColor = SystemColors.WindowText;
            this.cmbHSType.Name = "cmbHSType";
            this.cmbHSType.Size = new System.Drawing.Size(90, 25);
            this.cmbHSType.SelectedIndexChanged += new System.EventHandler(this.cmbHSType_SelectedIndexChanged);
            this.cmbHSType.Click += new System.EventHandler(this.cmbHSType_Click);
            // 
            // ParameterStructureVersionToolStripLabel
            // 
            this.ParameterStructureVersionToolStripLabel.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold, GraphicsUnit.Point, 0);
            this.ParameterStructureVersionToolStripLabel.ForeColor = Color.Blue;
            this.ParameterStructureVersionToolStripLabel.Name = "ParameterStructureVersionToolStripLabel";
            this.ParameterStructureVersionToolStripLabel.Size = new System.Drawing.Size(73, 22);
            this.ParameterStructureVersionToolStripLabel.Text = "Config Rev.:";
            // 
            // cmbParameterStructureVersion
            // 
            this.cmbParameterStructureVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbParameterStructureVersion.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cmbParameterStructureVersion.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold, GraphicsUnit.Point, 0);
            this.cmbParameterStructureVersion.ForeColor = Color.Blue;
            this.cmbParameterStructureVersion.Name = "cmbParameterStructureVersion";
            this.cmbParameterStructureVersion.Size = new System.Drawing.Size(90, 25);
            this.cmbParameterStructureVersion.SelectedIndexChanged += new System.EventHandler(this.cmbParameterStructureVersion_SelectedIndexChanged);
            this.cmbParameterStructureVersion.Click += new System.EventHandler(this.cmbParameterStructureVersion_Click);
            this.InitializeComponentPart2();
            this.InitializeComponentPart3();
            this.InitializeComponentPart4();
            this.InitializeComponentPart5();
            this.InitializeComponentPart6();
            this.InitializeComponentPart7();
            this.InitializeComponentPart8();
            this.InitializeComponentPart9();
        }
    }
}
