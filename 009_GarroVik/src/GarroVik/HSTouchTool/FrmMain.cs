/*
 * Declares the state of the main HSTouchTool window as a partial Windows Forms class that derives
 * from clsDPIAwarenessForm and implements EnhancedDrawingArea.IForm. Constants fix the settings
 * keys for two separate recent-file lists, a 60-second communication timeout, limits of 30 buttons
 * and 3 gestures, and the tag names and version number of the parameter file format. Fields hold
 * the communication, control box and bootloader interfaces, the hex parser and flasher, a
 * connection-check thread with its stop flag, a port-open flag, and the drawing object being
 * edited. A long run of control fields names the menus, toolbar, status bar, parameter tabs and
 * editors of the form. User32 imports at the end give access to device contexts and to the
 * foreground window.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

using System.Linq;
using System.Windows.Forms;

using GarroVik.UserControls;
using GarroVik.Communication;
using GarroVik.Tools;
using System.Threading;
using GarroVik.FlashTool;
using GarroVik.UserControls.EnhancedDrawingArea;
using GarroVik.ObjectData;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.CB;
using GarroVik.UserControls2;
using ApplicationException = System.ApplicationException;
using System.IO;

namespace GarroVik.HSTouchTool
{
    public partial class FrmMain : clsDPIAwarenessForm, EnhancedDrawingArea.IForm

    {
        #region class constants

        #region application related consts
        /// <summary>
        /// the application title (appears upper left corner of the window)
        /// (no change required)
        /// </summary>
        private const string C_APPTITLE = "GARROVIK HSTouchTool";

        /// <summary>
        /// the name under which the list of the recently used files is stored in the 
        /// program settings area
        /// separately for the configuration and the flash files
        /// (no change required)
        /// </summary>
        private const string C_RECENT_CONFIG_MRU_FILES = "UserSettings_MRUList";
        /// <summary>
        /// Kept distinct from C_RECENT_CONFIG_MRU_FILES. Both strings name entries in the program
        /// settings, so equal values would make the configuration list and the flash list read and
        /// write one entry instead of two. This matches the split between oMRU and oFlashMRU.
        /// </summary>
        private const string C_RECENT_FLASH_CONFIG_MRU_FILES = "UserSettings_MRUListFlash";

        #endregion

        #region communication related consts

        /// <summary>
        /// communication timeout set to 60 seconds
        /// this has to be used in a test environments, where there is
        /// a connection between the BootLoader and the MC via UART
        /// if there is no connection between the BootLoader and the MC the 
        /// timeout could be set to 100ms or smaller
        /// as there is a disadvantage when there is no connection between the 
        /// BootLoader and the MC, the test situation and connection should be 
        /// explicitly excluded. This then still requires a way to react accordingly
        /// to timeouts which might not be guaranteed to work 100%.
        /// again: the current setting is usable for both:
        /// 1) no connction between BootLoader and MC at all
        /// 2) a valid connection between Loader and MC
        /// but it is NOT usable for testing if there are NO responses received (the timeout has be set to shrtter periods in between
        /// there are valid method like doing this, but it has to be properly aligned with the developer!
        /// </summary>
        private const double C_COMM_TIMEOUT = 60.0;

        #endregion

        #region HSTouchTool Specific Constants

        /// <summary>
        /// maximal number of buttons supported
        /// </summary>
        private const int C_MAX_NUMBER_OF_BUTTONS = 30;

        /// <summary>
        /// critical number of buttons
        /// </summary>
        private const int C_CRITICAL_NUMBER_OF_BUTTONS = 12;

        #region File Format

        /// <summary>
        /// This is the key name, and C_FILE_VERSION is the number kept under it. The two are
        /// related but have different types: this one is a string and the other an int.
        /// </summary>
        private const string C_VERSION_TAG = "Version";  // stored in the File with this TAG! not to be mismatched with C_FILE_VERSION
        /// <summary>
        /// As a private const, the value 3 is built into each place in this class that uses it, so
        /// a change takes effect only after a rebuild.
        /// </summary>
        private const int C_FILE_VERSION = 3;            // new file format is created! MUST BE CHANGED IF THE FILE FORMAT CHANGES
        /// <summary>
        /// Extension of the parameter files (without the dot) the open and save dialogs use.
        /// </summary>
        private const string c_sLptExtension = "lpt";
        /// <summary>
        /// Key name for the device type, one of the string tags in this File Format region beside
        /// C_VERSION_TAG. The string, not the constant's name, is what identifies the entry.
        /// </summary>
        private const string C_DEVICETYPE_TAG = "DeviceType";
        /// <summary>
        /// Key name for the device family, in the same style as C_DEVICETYPE_TAG.
        /// </summary>
        private const string C_DEVICEFAMILY_TAG = "DeviceFamily";
        /// <summary>
        /// Holds a tag string even though its name lacks the _TAG suffix of its neighbours. It is
        /// the key name, not a version number.
        /// </summary>
        private const string C_STRUCTURE_VERSION = "StructureVersion";
        /// <summary>
        /// Key name for the data section. The other tags in this region are separate keys from it.
        /// </summary>
        private const string C_DATA_TAG = "Data";

        #endregion

        #region Application Specific Stuff

        /// <summary>
        /// name of help file to look for on hard drive
        /// </summary>
        private const string C_HSTOUCHTOOL_HELPFILENAME = "HSTouchTool.chm";

        #endregion

        #endregion

        #endregion

        #region class data structures

        #endregion

        #region class data

        #region selection / switches / status information

        /// <summary>
        /// save the information if the GUI is locked
        /// </summary>
        private bool bIsGUILocked = false;

        /// <summary>
        /// button image list instance
        /// </summary>
        private SButtonImage oButtonList = null;
        /// <summary>
        /// Counterpart of oButtonList with the SButtonImageDMUI type. Both start as null, so code
        /// reading either one has to allow for the unassigned case.
        /// </summary>
        private SButtonImageDMUI oButtonList_DMUIC = null;

        #region File Handling related

        /// <summary>
        /// file path to save the configuration of the currently used file
        /// </summary>
        private GarroVik.Tools.Utilities.SFilePath oFilePath;

        /// <summary>
        /// MRU handler for the configuration files
        /// </summary>  
        private clsMRUHandler oMRU = null;

        /// <summary>
        /// MRU handler for the flash files
        /// </summary>  
        private clsMRUHandler oFlashMRU = null;

        /// <summary>
        /// handler required to get the data from a hex file parser to a Flasher
        /// </summary>
        private IHexFileParser oHexParser = null;

        #endregion

        #region communication

        /// <summary>
        /// communication class
        /// </summary>
        private GarroVik.Communication.Communication oComm = null;

        /// <summary>
        /// control box interface instance
        /// </summary>
        private GarroVik.Communication.Base.CB.IControlBox oControlbox = null;

        /// <summary>
        /// BootLoader interface instance
        /// </summary>
        private GarroVik.Communication.Base.BL.IBootloader oBootloader = null;

        #endregion

        #region text field content controlling
        #endregion

        #endregion

        /// <summary>
        /// Flasher interface, null until assigned. It sits outside the File Handling region,
        /// although oHexParser's summary describes parsed hex data going to a Flasher.
        /// </summary>
        private IFlasher oFlasher = null;

        #region MC connection related

        /// <summary>
        /// Controlbox connection status struct instance
        /// </summary>
        private SCBConnectionState oCBConnectionState = new SCBConnectionState();

        /// <summary>
        /// detect if a button was pressed on the MC via the Controlbox background thread instance
        /// </summary>
        private Thread oConnectionCheckBackgroundThread = null;

        /// <summary>
        /// controlling the background thread flag variable
        /// </summary>
        private bool bThreadShouldStop = false; // FALSE mean this thread should be running

        /// <summary>
        /// show if the comm port is opened 
        /// </summary>
        private bool bComPortIsOpen = false;

        #region delegates for thread access to the WinGUI

        #endregion

        #endregion

        #region UI stuff

        #region EnhancedDrawingArea / Panel

        /// <summary>
        /// Largest display coordinate. With 0 as the smallest, a coordinate takes 256 values, 0
        /// through 255, which is exactly the range of a byte. The lbl0 and lbl255 label fields
        /// carry the two ends of that range in their names.
        /// </summary>
        private const int iMaxDisplayPixel = 255;

        /// <summary>
        /// EnhancedDrawingArea - Object which is currently under modification (moving, resizing and so on)
        /// </summary>
        private clsDrawObject oCurrentObjectUnderModification = null;

        /// <summary>
        /// minimum distance for mouse movement for calculation of new object dimensions (X - direction)
        /// </summary>
        private const byte C_MinDistanceX = 1;  // the distance can become smaller than a pixel (i.e. if PictureBox is smaller than the panel area) => prevent division by 0

        /// <summary>
        /// minimum distance for mouse movement for calculation of new object dimensions (Y - direction)
        /// </summary>
        private const byte C_MinDistanceY = 1;  // the distance can become smaller than a pixel (i.e. if PictureBox is smaller than the panel area) => prevent division by 0

        /// <summary>
        /// Screen of button to be captured
        /// Note: all buttons are on the same screen!
        /// </summary>
        protected Screen oScreen;

        /// <summary>
        /// Boolean to represent we are going to capture something in secondary screen
        /// </summary>
        protected bool bScreenMove;

        #endregion

        #region ListView

        /// <summary>
        /// index of a previously selected listview item
        /// </summary>
        private int iPreviousSelectedIndex;

        #endregion

        /// <summary>
        /// Upper bound of 3 for gesture entries, kept apart from the limit of 30 in
        /// C_MAX_NUMBER_OF_BUTTONS.
        /// </summary>
        private const int C_MAX_NUMBER_OF_GESTURES = 3;

        #endregion

        /// <summary>
        /// Records whether the Ctrl key is held. As an unassigned bool field it starts false, so
        /// until it is set, Ctrl counts as released.
        /// </summary>
        private bool bCTRLModifierPressed;
        /// <summary>
        /// Container for non-visual components in the usual Windows Forms designer arrangement. It
        /// stays null until something creates it.
        /// </summary>
        private IContainer components;
        /// <summary>
        /// Fields declared internal can be reached by other types in the same assembly, while
        /// private ones are visible only inside FrmMain. Narrowing an internal field may therefore
        /// break code elsewhere in the assembly.
        /// </summary>
        internal StatusStrip sbStatusBar;
        /// <summary>
        /// Status strip items whose names cover connection state, control box, text in use,
        /// configuration revision, general info and COM port.
        /// </summary>
        internal ToolStripDropDownButton ToolStripDropDownButtonConnected;
        internal ToolStripStatusLabel ToolStripStatusLabelControlbox;
        internal ToolStripStatusLabel ToolStripStatusLabelUsingText;
        internal ToolStripStatusLabel ToolStripStatusLabelConfigRev;
        internal ToolStripStatusLabel ToolStripInfo;
        internal ToolStripStatusLabel ToolStripStatusCOMPort;
        /// <summary>
        /// Main menu strip. The ToolStripMenuItem and separator fields that follow carry the names
        /// of its menus and entries.
        /// </summary>
        internal MenuStrip mnuMainMenuStrip;
        internal ToolStripMenuItem FileMainMenuItem;
        internal ToolStripMenuItem OpenMainSubMenuItem;
        internal ToolStripSeparator ToolStripSeparator4;
        /// <summary>
        /// Named for recent configuration files. FlashRecentFilesToolStripMenuItem further down has
        /// the matching name for flash files.
        /// </summary>
        internal ToolStripMenuItem RecentFilesSubMenuItem;
        internal ToolStripSeparator ToolStripSeparator5;
        internal ToolStripMenuItem CloseMainSubMenuItem;
        internal ToolStripMenuItem InterfaceMainMenuItem;
        internal ToolStripMenuItem CloseCOMMainSubMenuItem;
        internal ToolStripMenuItem OpenCOMMainSubMenuItem;
        internal ToolStripMenuItem ToggleCOMMainSubMenuItem;
        internal ToolStripSeparator ReinitComPortToolStripSeparator;
        internal ToolStripMenuItem ReInitComPortsMenuItem;
        internal ToolStripMenuItem ReInitComPortsDevconMenuItem;
        /// <summary>
        /// Typed as ToolStripSeparator despite a name ending in MenuItem1, so it is a divider and
        /// not a clickable entry.
        /// </summary>
        internal ToolStripSeparator ToolStripMenuItem1;
        internal ToolStripMenuItem OptionsMainMenuItem;
        internal ToolStripMenuItem InfoMainMenuItem;
        internal ToolStripSeparator ToolStripSeparator2;
        internal ToolStripMenuItem AboutMainSubMenuItem;
        /// <summary>
        /// Menu entry named for keeping the window on top of others.
        /// </summary>
        internal ToolStripMenuItem WindowTopMostToolStripMenuItem;
        /// <summary>
        /// SaveMainSubMenuItem and SaveAsMainSubMenuItem are private, while their toolbar twins
        /// SaveToolStripButton and SaveAsToolStripButton are internal.
        /// </summary>
        private ToolStripMenuItem SaveMainSubMenuItem;
        private ToolStripMenuItem SaveAsMainSubMenuItem;

        internal ToolStripMenuItem HelpMainMenuItem;

        /// <summary>
        /// Panel named as the holder for the toolbar. MainToolStrip below is the strip of buttons.
        /// </summary>
        internal Panel pnlToolBarPanel;

        internal ToolStrip MainToolStrip;
        internal ToolStripSeparator ToolStripSeparator3;
        /// <summary>
        /// The toolbar buttons are declared in groups split by separators: new/open/save,
        /// create/rename/duplicate/delete, cut/copy/paste, then flash, upload/download and help.
        /// </summary>
        internal ToolStripButton NewToolStripButton;
        internal ToolStripButton OpenToolStripButton;
        internal ToolStripButton SaveToolStripButton;
        internal ToolStripButton SaveAsToolStripButton;
        internal ToolStripSeparator toolStripSeparator;
        internal ToolStripButton CreateToolStripButton;
        internal ToolStripButton RenameToolStripButton;
        internal ToolStripButton DuplicateToolStripButton;
        internal ToolStripButton DeleteToolStripButton;
        internal ToolStripSeparator ToolStripSeparator6;
        internal ToolStripButton CutToolStripButton;
        internal ToolStripButton CopyToolStripButton;
        internal ToolStripButton PasteToolStripButton;
        
        /// <summary>
        /// Flash group: open flash file, flash firmware and flash download. The Flash menu under
        /// FlashMainMenuItem declares entries with matching names.
        /// </summary>
        internal ToolStripSeparator FlashToolStripSeparator;
        internal ToolStripButton OpenFlashFileToolStripButton;
        internal ToolStripButton FlashFirmwareToolStripButton;
        internal ToolStripButton FlashDownloadToolStripButton;
        internal ToolStripSeparator toolStripSeparator7;
        /// <summary>
        /// UploadMainSubMenuItem and DownloadMainSubMenuItem are menu entries with the same names
        /// as these two buttons.
        /// </summary>
        internal ToolStripButton UploadToolStripButton;
        internal ToolStripButton DownloadToolStripButton;
        /// <summary>
        /// A toolbar label, not a status strip item, unlike ToolStripStatusLabelConfigRev.
        /// </summary>
        internal ToolStripLabel CTRevLabel;
        internal ToolStripSeparator ToolStripSeparator9;
        internal ToolStripButton HelpToolStripButton;
        /// <summary>
        /// Top-level split container, declared next to pnlView and pnlControl.
        /// scBottomSplitContainer is a second, separate split container.
        /// </summary>
        private SplitContainer scMainSplitContainer;
        private Panel pnlView;
        private Panel pnlControl;
        private SplitContainer scBottomSplitContainer;
        /// <summary>
        /// Editing buttons for the button list. btnModify and btnClear further down have names from
        /// the same set, and the btnGestureArea fields repeat the set for gesture areas.
        /// </summary>
        internal Button btnRemove;
        internal Button btnNew;
        internal Button btnAdd;
        private GarroVik.UserControls.EnhancedLabel elbButtonList;
        private GroupBox gbNewButton;
        /// <summary>
        /// Combo box named for choosing a function.
        /// </summary>
        private ComboBox cmbFunctionSelector;
        private PictureBox pbButton;
        internal Button btnButton;
        private Label lblButton;
        private Label lblHeightSpot;
        private Label lblWidthSpot;
        private Label lblHeight;
        private Label lblWidth;
        private EnhancedTextbox etbHeight;
        private EnhancedTextbox etbWidth;
        private Label lblLeftTopSpot;
        private Label lblRightBottomSpot;
        private Label lblY2;
        private Label lblX2;
        private Label lblX1;
        private Label lblY1;
        /// <summary>
        /// Corner editors: X1 and Y1 for the top-left corner, X2 and Y2 for the bottom-right.
        /// etbWidth and etbHeight are separate fields, and no declaration here ties them to the
        /// corners.
        /// </summary>
        private EnhancedTextbox etbTopLeftY1;
        private EnhancedTextbox etbBottomRightX2;
        private EnhancedTextbox etbTopLeftX1;
        private EnhancedTextbox etbBottomRightY2;
        /// <summary>
        /// Progress bar of the EnhancedProgressbar type from the user control libraries.
        /// </summary>
        private EnhancedProgressbar epbProgress;
        private PictureBox pbLD;
        private PictureBox pbHSTouch2;
        private PictureBox pbHSTouch1;
        private Label lblButtonlBackground;
        internal ToolStripMenuItem FlashMainMenuItem;
        internal ToolStripMenuItem OpenFlashFileToolStripMenuItem;
        internal ToolStripMenuItem FlashRecentFilesToolStripMenuItem;
        internal ToolStripMenuItem FlashImageFileInfoToolStripMenuItem;
        internal ToolStripSeparator toolStripSeparator1;
        internal ToolStripMenuItem FlashFirmwareToolStripMenuItem;
        internal ToolStripMenuItem FlashDownloadToolStripMenuItem;
        internal ToolStripMenuItem FlashContinuousToolStripMenuItem;
        private Label lblResults;
        private ToolStripMenuItem NewMainMenuItem;
        /// <summary>
        /// Button list view. rbList and rbGroup in gbListViewView name the two ways to show it, and
        /// iPreviousSelectedIndex keeps an earlier selected index.
        /// </summary>
        private ListView lvButtonList;
        private GroupBox gbListViewView;
        private RadioButton rbList;
        private RadioButton rbGroup;
        /// <summary>
        /// btnTest and btnTest2 are two separate buttons.
        /// </summary>
        internal Button btnTest;
        internal Button btnClear;
        internal Button btnTest2;
        /// <summary>
        /// Display picture box declared beside pnlDisplay. The comments on C_MinDistanceX and
        /// C_MinDistanceY note that a PictureBox can be smaller than its panel, which makes the
        /// mouse distance drop below a pixel.
        /// </summary>
        private PictureBox pbDisplay;
        private Panel pnlDisplay;
        private GroupBox gbPanel;
        internal Button btnModify;
        private ToolStripMenuItem UploadMainSubMenuItem;
        private ToolStripMenuItem DownloadMainSubMenuItem;
        private ToolStripSeparator toolStripSeparator8;
        /// <summary>
        /// Panel buttons. btnAddPanel belongs with them by name but is declared near the end of the
        /// list.
        /// </summary>
        private Button btnSelectPanel;
        private Button btnRemovePanel;
        private Button btnClearPanel;
        private GarroVik.UserControls.EnhancedLabel elbTools;
        /// <summary>
        /// Buttons named for moving an object to the front or back.
        /// </summary>
        private Button btnFront;
        private Button btnBack;
        private Label lblLD;
        /// <summary>
        /// Main drawing area. enhancedDrawingArea1 and enhancedDrawingArea2 further down are two
        /// more instances of the same type, each declared next to its own PictureBox.
        /// </summary>
        private EnhancedDrawingArea enhDrawingArea;
        private Label lblLeftTopEdge;
        private Label lblRightBottomEdge;
        private Label lbl0;
        private Label lbl255;
        private Label lblPanelBackground;
        /// <summary>
        /// Typed as ClickThroughPicturebox rather than plain PictureBox, unlike pbLD and the other
        /// picture boxes.
        /// </summary>
        private ClickThroughPicturebox ctpbLED;
        private Label lblHintText;
        private Label lblHint;
        /// <summary>
        /// Menu toggle named for advanced settings. EnableImmunityParametertoolStripMenuItem is a
        /// second toggle of the same kind.
        /// </summary>
        private ToolStripMenuItem EnableAdvancedSettingsToolStripMenuItem;
        /// <summary>
        /// Device type radio buttons, with gbTypeSelector declared as their group box. RadioButtons
        /// that share one container clear each other when one is checked.
        /// </summary>
        private RadioButton rbHSTouchIL;
        private RadioButton rbHSTouchUD;
        private EnhancedGroupbox gbTypeSelector;
        /// <summary>
        /// VerifyStripButton and VerifyStripMenuItem form a toolbar and menu pair with matching
        /// names.
        /// </summary>
        private ToolStripButton VerifyStripButton;
        private ToolStripMenuItem VerifyStripMenuItem;
        private RadioButton rbHSCTouchUDWRK;
        private EnhancedTextbox InnerEnhancedTextbox;
        private ToolStripMenuItem EnableImmunityParametertoolStripMenuItem;
        /// <summary>
        /// Fully qualified because both GarroVik.UserControls and GarroVik.UserControls2 are
        /// imported and both declare an EnhancedTabControl, so the bare type name would be
        /// ambiguous.
        /// </summary>
        private GarroVik.UserControls2.EnhancedTabControl etcParameter;
        private TabPage tbTouch;
        /// <summary>
        /// Key lock enable and disable radios. rbKeyLockEnabled_TOUCHUI and
        /// rbKeyLockDisabled_TOUCHUI near the end repeat the pair under gbKeylock_TOUCHUI.
        /// </summary>
        private GroupBox gbKeyLock;
        private RadioButton rbKeyLockDisabled;
        private RadioButton rbKeyLockEnabled;
        private GroupBox gbImmunityParameter;
        /// <summary>
        /// Immunity and scan parameters use EnhancedTrackbar sliders, each declared with a label of
        /// matching name.
        /// </summary>
        private EnhancedTrackbar etbSelfTouchNoiseThreshBlock;
        private Label lblSelfTouchNoiseThresholdBlock;
        private EnhancedTrackbar etbSendKeyDelay;
        private EnhancedTrackbar etbSendKeyDelayHighNoise;
        private EnhancedTrackbar etbKeyDetectionDelay;
        private EnhancedTrackbar etbKeyHistory;
        private EnhancedTrackbar etbSelfTouchNoiseThreshLow;
        private EnhancedTrackbar etbSelfTouchNoiseThreshHigh;
        private Label lblSelfTouchNoiseThresholdHigh;
        private Label lblSelfTouchNoiseThresholdLow;
        private Label lblKeyHistory;
        private Label lblKeyDetectionDelay;
        private Label lblSendKeyDelay;
        private Label lblSendKeyDelayHighNoise;
        private Label lblSelfTouchThresh;
        /// <summary>
        /// Check box named for a decimal-point indicator during EEPROM writing. cbAutoSleep10Min is
        /// a separate check box.
        /// </summary>
        private CheckBox cbDecimalPointEEPROMWritingIndicator;
        private Label lblSelfScanTime;
        private CheckBox cbAutoSleep10Min;
        private Label lblMutTouchThresh;
        private Label lblMutScanTime;
        private EnhancedTrackbar etbMutScanTime;
        private EnhancedTrackbar etbSelfTouchThresh;
        private EnhancedTrackbar etbMutTouchThresh;
        private EnhancedTrackbar etbSelfScanTime;
        private GroupBox gbLine;
        private TabPage tbTouchUI;
        /// <summary>
        /// Qualified with GarroVik.UserControls, in contrast to etcParameter, which uses the
        /// UserControls2 type of the same name.
        /// </summary>
        private GarroVik.UserControls.EnhancedTabControl etcTouchLINParameter;
        private TabPage tbGeneralParameter;
        private TabPage tbGestureArea;
        /// <summary>
        /// Group for LIN activity timeouts. Its text boxes follow, and etbActivityTimeoutBOOT with
        /// lblActivityTimeoutBOOT is declared further down with the same prefix.
        /// </summary>
        private GroupBox gbLINActivityTimeOut;
        private Label lblActivityTimeoutKEYPRESSED;
        private Label lblActivityTimeoutUART_LIN_COMM;
        private Label lblActivityTimeoutAWAKEN_LIN;
        private Label lblActivityTimeoutAWAKEN_UART;
        private Label lblActivityTimeoutCAPSENSE;
        private Label lblActivityTimeoutSHOWING_UI;
        private EnhancedTextbox etbActivityTimeoutSHOWING_UI;
        private EnhancedTextbox etbActivityTimeoutCAPSENSE;
        private EnhancedTextbox etbActivityTimeoutAWAKEN_UART;
        private EnhancedTextbox etbActivityTimeoutAWAKEN_LIN;
        private EnhancedTextbox etbActivityTimeoutUART_LIN_COMM;
        private EnhancedTextbox etbActivityTimeoutKEYPRESSED;
        /// <summary>
        /// Keeps the generic designer name groupBox1. Keyboard timeout editors are declared right
        /// after it.
        /// </summary>
        private GroupBox groupBox1;
        private EnhancedTextbox etbKeyboardTimeoutMicroswitchTouchAllowed;
        private EnhancedTextbox etbKeyboardTimeoutTouchHovering;
        private EnhancedTextbox etbKeyboardTimeoutLongClick;
        private EnhancedTextbox etbKeyboardTimeoutMultiClick;
        private Label lblKeyboardTimeoutMultiClick;
        private Label lblKeyboardTimeoutLongClick;
        private Label lblKeyboardTimeoutTouchHovering;
        private Label lblKeyboardTimeoutMicroswitchTouchAllowed;
        /// <summary>
        /// Two virtual key timeout editors, each declared with a matching label.
        /// </summary>
        private EnhancedTextbox etbVirtualEnduranceKeyTimeout;
        private EnhancedTextbox etbVirtualSKeyTimeout;
        private Label lblVirtualSKeyTimeout;
        private Label lblVirtualEnduranceKeyTimeout;
        /// <summary>
        /// LED intensity editors. etblblLedIntensityPercentageBoosted carries both the etb and lbl
        /// prefixes in its name, so search for it by that exact spelling.
        /// </summary>
        private EnhancedTextbox etbLedInitialIntensity;
        private Label lblLedInitialIntensity;
        private GroupBox gbLINLEDIntensity;
        private EnhancedTextbox etblblLedIntensityPercentageBoosted;
        private Label lblLedIntensitypercentageBoosted;
        private EnhancedTextbox etbLedIntensityPercentage;
        private Label lblLedIntensityPercentage;
        /// <summary>
        /// Gesture area list, which C_MAX_NUMBER_OF_GESTURES bounds at 3 by name. The coordinate,
        /// width and height editors below mirror the button editors.
        /// </summary>
        private ListView lvGestureAreaList;
        private GarroVik.UserControls.EnhancedLabel elbGestureArea;
        private EnhancedTextbox etbGestureAreaTopLeftX1;
        /// <summary>
        /// button1 and the label5 to label11 fields keep generic designer names, so they are found
        /// by name and not by purpose.
        /// </summary>
        internal Button button1;
        private Label label5;
        private Label label6;
        private Label label7;
        private Label lblGestureAreaHeight;
        private Label lblGestureAreaWidth;
        private EnhancedTextbox etbGestureAreaHeight;
        private EnhancedTextbox etbGestureAreaWidth;
        private Label label10;
        private Label label11;
        private Label lblGestureAreaBottomRightY2;
        private Label lblGestureAreaBottomRightX2;
        private Label lblGestureAreaTopLeftX1;
        private Label lblGestureAreaTopLeftY1;
        private EnhancedTextbox etbGestureAreaTopLeftY1;
        private EnhancedTextbox etbGestureAreaBottomRightX2;
        private EnhancedTextbox etbGestureAreaBottomRightY2;
        /// <summary>
        /// Gesture area tuning editors: maximum change between measurements, minimal number of
        /// samples, finish timeout and required total distance.
        /// </summary>
        private Label lblGestureAreaMaxChangeBetweenMeasurements;
        private EnhancedTextbox etbGestureAreaMaxChangeBetweenMeasurements;
        private EnhancedTextbox etbGestureAreaMinimalNumberOfSamples;
        private EnhancedTextbox etbGestureAreaFinishTimeout10ms;
        private Label lblGestureAreaMinimalNumberOfSamples;
        private Label lblGestureAreaRequiredTotalDistance;
        private Label lblGestureAreaFinishTimeout10ms;
        private EnhancedTextbox etbGestureAreaRequiredTotalDistance;
        /// <summary>
        /// gbGestureAreaListViewView and its two radios repeat the list or group switch of
        /// gbListViewView for gesture areas.
        /// </summary>
        private GroupBox gbGestureAreaListViewView;
        private RadioButton rbGestureAreaList;
        private RadioButton rbGestureAreaGroup;
        /// <summary>
        /// Gesture area counterparts of btnModify, btnClear, btnRemove, btnNew and btnAdd.
        /// </summary>
        internal Button btnGestureAreaModify;
        internal Button btnGestureAreaClear;
        internal Button btnGestureAreaRemove;
        internal Button btnGestureAreaNew;
        internal Button btnGestureAreaAdd;
        private GroupBox gbLINNoiseThreshold;
        /// <summary>
        /// The label fields in this group end in MHz and the text boxes in kHz. Pair them by widget
        /// number and by 750 or 1000, not by the suffix.
        /// </summary>
        private Label lblNoiseThresholdWidget1_1000MHz;
        private EnhancedTextbox etbNoiseThresholdWidget1_1000kHz;
        private EnhancedTextbox etbNoiseThresholdWidget0_750kHz;
        private EnhancedTextbox etbNoiseThresholdWidget0_1000kHz;
        private Label lblNoiseThresholdWidget0_750MHz;
        private Label lblNoiseThresholdWidget0_1000MHz;
        private Label lblNoiseThresholdWidget1_750MHz;
        private EnhancedTextbox etbNoiseThresholdWidget1_750kHz;
        /// <summary>
        /// LIN type radios named Standard, Endurance and Alvelia, which are alternatives if they
        /// share a container.
        /// </summary>
        private RadioButton rbLINHSTypeStandard;
        private RadioButton rbLINHSTypeEndurance;
        private RadioButton rbLINHSTypeAlvelia;
        private Label lblGestureArea;
        /// <summary>
        /// BOOT activity timeout, declared apart from the other activity timeout fields.
        /// </summary>
        private Label lblActivityTimeoutBOOT;
        private EnhancedTextbox etbActivityTimeoutBOOT;
        /// <summary>
        /// Correction factor tab for widget 0. Its editors are named etbCorr0_a_b with a from 0 to
        /// 2 and b from 0 to 12, which makes 39 fields.
        /// </summary>
        private TabPage tbCorrectionFactWidget0;
        private GroupBox gbCorrectionFactorWidget0;
        private EnhancedTextbox etbCorr0_0_0;
        private EnhancedTextbox etbCorr0_0_2;
        private EnhancedTextbox etbCorr0_0_1;
        private EnhancedTextbox etbCorr0_0_9;
        private EnhancedTextbox etbCorr0_0_10;
        private EnhancedTextbox etbCorr0_2_9;
        private EnhancedTextbox etbCorr0_2_0;
        private EnhancedTextbox etbCorr0_2_2;
        private EnhancedTextbox etbCorr0_2_1;
        private EnhancedTextbox etbCorr0_1_0;
        private EnhancedTextbox etbCorr0_1_2;
        private EnhancedTextbox etbCorr0_1_1;
        private EnhancedTextbox etbCorr0_1_6;
        private EnhancedTextbox etbCorr0_1_8;
        private EnhancedTextbox etbCorr0_1_7;
        private EnhancedTextbox etbCorr0_0_6;
        private EnhancedTextbox etbCorr0_0_8;
        private EnhancedTextbox etbCorr0_0_7;
        private EnhancedTextbox etbCorr0_2_3;
        private EnhancedTextbox etbCorr0_2_5;
        private EnhancedTextbox etbCorr0_2_4;
        private EnhancedTextbox etbCorr0_1_3;
        private EnhancedTextbox etbCorr0_1_5;
        private EnhancedTextbox etbCorr0_1_4;
        private EnhancedTextbox etbCorr0_0_3;
        private EnhancedTextbox etbCorr0_0_5;
        private EnhancedTextbox etbCorr0_0_4;
        private EnhancedTextbox etbCorr0_1_9;
        private EnhancedTextbox etbCorr0_1_10;
        private EnhancedTextbox etbCorr0_2_10;
        /// <summary>
        /// Correction factor tab for widget 1. Its editors are named etbCorr1_a_b with a from 0 to
        /// 4 and b from 0 to 10, which makes 55 fields.
        /// </summary>
        private TabPage tbCorrectionFactWidget1;
        private GroupBox gbCorrectionFactorWidget1;
        private EnhancedTextbox etbCorr1_4_0;
        private EnhancedTextbox etbCorr1_4_2;
        private EnhancedTextbox etbCorr1_4_1;
        private EnhancedTextbox etbCorr1_3_0;
        private EnhancedTextbox etbCorr1_3_2;
        private EnhancedTextbox etbCorr1_3_1;
        private EnhancedTextbox etbCorr1_2_0;
        private EnhancedTextbox etbCorr1_2_2;
        private EnhancedTextbox etbCorr1_2_1;
        private EnhancedTextbox etbCorr1_1_0;
        private EnhancedTextbox etbCorr1_1_2;
        private EnhancedTextbox etbCorr1_1_1;
        private EnhancedTextbox etbCorr1_0_0;
        private EnhancedTextbox etbCorr1_0_2;
        private EnhancedTextbox etbCorr1_0_1;
        private EnhancedTextbox etbCorr1_4_4;
        private EnhancedTextbox etbCorr1_4_3;
        private EnhancedTextbox etbCorr1_3_4;
        private EnhancedTextbox etbCorr1_3_3;
        private EnhancedTextbox etbCorr1_2_4;
        private EnhancedTextbox etbCorr1_2_3;
        private EnhancedTextbox etbCorr1_1_4;
        private EnhancedTextbox etbCorr1_1_3;
        private EnhancedTextbox etbCorr1_0_4;
        private EnhancedTextbox etbCorr1_0_3;
        private EnhancedTextbox etbCorr1_4_9;
        private EnhancedTextbox etbCorr1_4_8;
        private EnhancedTextbox etbCorr1_3_9;
        private EnhancedTextbox etbCorr1_3_8;
        private EnhancedTextbox etbCorr1_2_9;
        private EnhancedTextbox etbCorr1_2_8;
        private EnhancedTextbox etbCorr1_1_9;
        private EnhancedTextbox etbCorr1_1_8;
        private EnhancedTextbox etbCorr1_0_9;
        private EnhancedTextbox etbCorr1_0_8;
        private EnhancedTextbox etbCorr1_4_5;
        private EnhancedTextbox etbCorr1_4_7;
        private EnhancedTextbox etbCorr1_4_6;
        private EnhancedTextbox etbCorr1_3_5;
        private EnhancedTextbox etbCorr1_3_7;
        private EnhancedTextbox etbCorr1_3_6;
        private EnhancedTextbox etbCorr1_2_5;
        private EnhancedTextbox etbCorr1_2_7;
        private EnhancedTextbox etbCorr1_2_6;
        private EnhancedTextbox etbCorr1_1_5;
        private EnhancedTextbox etbCorr1_1_7;
        private EnhancedTextbox etbCorr1_1_6;
        private EnhancedTextbox etbCorr1_0_5;
        private EnhancedTextbox etbCorr1_0_7;
        private EnhancedTextbox etbCorr1_0_6;
        /// <summary>
        /// Further widget 0 editors declared among the widget 1 fields. A field's place in the grid
        /// comes from its name, not its position in this list.
        /// </summary>
        private EnhancedTextbox etbCorr0_2_6;
        private EnhancedTextbox etbCorr0_2_8;
        private EnhancedTextbox etbCorr0_2_7;
        private EnhancedTextbox etbCorr1_4_10;
        private EnhancedTextbox etbCorr1_3_10;
        private EnhancedTextbox etbCorr1_0_10;
        private EnhancedTextbox etbCorr1_2_10;
        private EnhancedTextbox etbCorr1_1_10;
        private Label label14;
        private EnhancedDrawingArea enhancedDrawingArea1;
        private PictureBox pictureBox1;
        private Label label15;
        private EnhancedDrawingArea enhancedDrawingArea2;
        private PictureBox pictureBox2;
        /// <summary>
        /// Widget 0 editors with the second index 11 or 12, declared last of that grid.
        /// </summary>
        private EnhancedTextbox etbCorr0_1_11;
        private EnhancedTextbox etbCorr0_1_12;
        private EnhancedTextbox etbCorr0_2_12;
        private EnhancedTextbox etbCorr0_0_11;
        private EnhancedTextbox etbCorr0_0_12;
        private EnhancedTextbox etbCorr0_2_11;
        /// <summary>
        /// Toolbar combo box for the HS family type. cmbParameterStructureVersion further down is a
        /// second toolbar combo box.
        /// </summary>
        private ToolStripLabel HSFamilyTypeToolStripLabel;
        private ToolStripComboBox cmbHSType;
        private ToolStripSeparator toolStripSeparator10;
        /// <summary>
        /// Progress and device count labels, declared internal like the toolbar items.
        /// </summary>
        internal Label lblPercentage;
        internal Label lblDeviceCount;
        /// <summary>
        /// CapSense parameter tab. Its history length, bit count, tolerance and lock cycle editors
        /// each come with a matching label.
        /// </summary>
        private TabPage tbCapsense;
        private Label lblAboveThresholdHistoryLength;
        private EnhancedTextbox etbReportHistoryLength;
        private EnhancedTextbox etbMinRealStateBitCnt;
        private EnhancedTextbox etbRealStateHistoryLength;
        private EnhancedTextbox etbMinAboveThresholdHystBitCnt;
        private EnhancedTextbox etbAboveThresholdHystHistoryLength;
        private Label lblMinRealStateBitCnt;
        private Label lblReportHistoryLength;
        private Label lblAboveThresholdHystHistoryLength;
        private Label lblMinAboveThresholdHystBitCnt;
        private Label lblRealStateHistoryLength;
        private EnhancedTextbox etbAboveThresholdHistoryLength;
        private EnhancedTextbox etbMinAboveThresholdHistoryBitCnt;
        private Label lblMinAboveThresholdHistoryBitCnt;
        private EnhancedTextbox etbDriveEvenIfAdditionalTolerance;
        private EnhancedTextbox etbNoiseLevelThreshold;
        private EnhancedTextbox etbLockCollectingDurationCycle;
        private EnhancedTextbox etbLockStartCollectingCycle;
        private EnhancedTextbox etbDriveEvenIfMissingTolerance;
        private EnhancedTextbox etbMinReportMaskCnt;
        private Label lblDriveEvenIfMissingTolerance;
        private Label lblMinReportMaskCnt;
        private Label lblNoiseLevelThreshold;
        private Label lblLockStartCollectingCycle;
        private Label lblLockCollectingDurationCycle;
        private Label lblDriveEvenIfAdditionalTolerance;
        /// <summary>
        /// CapSense behaviour switches as check boxes, next to the text box for the strategy when
        /// noise is above the threshold.
        /// </summary>
        private CheckBox cbApplyCorrectionOnlyAboveNoiseThreshold;
        private CheckBox cbEmptyAllCapSenseBuffersAfterRelease;
        private CheckBox cbDriveDuringLockSampling;
        private CheckBox cbDriveBeforeLockSampling;
        private EnhancedTextbox etbStrategyWhenNoiseAboveThreshold;
        private Label lblStrategyWhenNoiseAboveThreshold;
        private CheckBox cbApplyCorrectionFactorWhenHeavyNoise;
        /// <summary>
        /// Toolbar combo box for the parameter structure version, separate from
        /// C_STRUCTURE_VERSION, which is only a tag name.
        /// </summary>
        private ToolStripLabel ParameterStructureVersionToolStripLabel;
        private ToolStripComboBox cmbParameterStructureVersion;
        /// <summary>
        /// Info label for the touch UI tab.
        /// </summary>
        private Label lblTOUCH_UI_Info;
        private ToolStripSeparator toolStripSeparator11;
        private Button btnAddPanel;
        private Label label3;
        private Label label2;
        private Label label1;
        /// <summary>
        /// Key lock group for the touch UI, repeating gbKeyLock with the _TOUCHUI suffix on each
        /// field.
        /// </summary>
        private GroupBox gbKeylock_TOUCHUI;
        private RadioButton rbKeyLockDisabled_TOUCHUI;
        private RadioButton rbKeyLockEnabled_TOUCHUI;

        #region methods

        #region Windows API functions

        /// <summary>
        /// Returns a device context for the given window, or for the whole screen when hwnd is
        /// IntPtr.Zero. Each context obtained this way has to be returned through ReleaseDC with
        /// the same hwnd. Unlike the imports below, this one is public.
        /// </summary>
        [DllImport("User32.dll", EntryPoint = "GetDC")]
        public static extern IntPtr GetDC(IntPtr hwnd);

        /// <summary>
        /// Gives back a context from GetDC. The hwnd has to be the one passed to GetDC for that
        /// context. It is public like GetDC.
        /// </summary>
        [DllImport("User32.dll", EntryPoint = "ReleaseDC")]
        public static extern void ReleaseDC(IntPtr hwnd, IntPtr dc);

        /// <summary>
        /// Returns true when Windows brought the window to the front. Windows may refuse when the
        /// calling thread does not own the current foreground input, and joining input queues
        /// through AttachThreadInput is the usual way to gain it.
        /// </summary>
        [DllImport("User32.dll", EntryPoint = "SetForegroundWindow")]
        private static extern bool SetForegroundWindow(IntPtr hWnd);

        /// <summary>
        /// Joins the input queues of two threads when fAttach is true, and separates them when it
        /// is false. A join should be undone with the same pair of ids and false. A nonzero result
        /// means success.
        /// </summary>
        [DllImport("User32.dll", EntryPoint = "AttachThreadInput")]
        private static extern int AttachThreadInput(IntPtr idAttach, IntPtr idAttachTo, bool fAttach);

        /// <summary>
        /// Handle of the window currently in the foreground, which may belong to another process.
        /// It can be IntPtr.Zero, for instance while activation is changing.
        /// </summary>
        [DllImport("User32.dll", EntryPoint = "GetForegroundWindow")]
        private static extern IntPtr GetForegroundWindow();

        /// <summary>
        /// Returns the id of the thread that created hwnd, typed as IntPtr here, the same type
        /// AttachThreadInput takes for its ids. The second argument points to storage for the
        /// process id and may be IntPtr.Zero when only the thread id is wanted.
        /// </summary>
        [DllImport("User32.dll", EntryPoint = "GetWindowThreadProcessId")]
        private static extern IntPtr GetWindowThreadProcessId(IntPtr hwnd, IntPtr lpdwProcessId);

        #endregion

        #endregion

        #endregion
    }
}
