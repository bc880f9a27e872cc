/*
 * Holds the main form's fields, its constructor, load, shown and closing handlers, and the layout
 * and function-selector setup for three touch device types. On load, Init first restores the
 * preferred COM port when running standalone. It then fills the key-to-resource and key-to-ID
 * dictionaries, sets up the status strip, drawing pens, MRU lists, list view and interface menu,
 * opens the COM port and starts a background connection-check thread. Each Init*Layout method sets
 * the button list's device type, filters the function selector for that type and then positions
 * the display controls. On closing, settings are saved, a connected control box is disconnected,
 * the port is closed and the thread is asked to stop.
 */
using System;
using System.Windows.Forms;
using System.Net.NetworkInformation;
using System.IO.Ports;
using System.Collections.Generic;
using System.Drawing;
using Garrovik.UserControls;
using Garrovik.UserControls.Parameter;
using Garrovik.UserControls.EnhancedDrawingArea;
using Garrovik.FlashTool;
using Garrovik.Communication;
using System.Threading;
using Garrovik.ObjectData;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using Tools;
using Garrovik.HSTouchTool.Properties;
using System.Resources;

namespace Garrovik.HSTouchTool
{
    public partial class frmMain : clsDPIAwarenessForm, EnhancedDrawingArea.IForm
    {
        /// <summary>
        /// Window caption, assigned to Text at the start of Init's main try block.
        /// </summary>
        private const string C_APPTITLE = "GARROVIK HSTouchTool";
        /// <summary>
        /// Settings key for the configuration recent-files list, passed to the first clsMRUHandler
        /// created in Init.
        /// </summary>
        private const string C_RECENT_CONFIG_MRU_FILES = "UserSettings_MRUList";
        /// <summary>
        /// Settings key for the flash-image recent-files list, kept separate so the two MRU menus
        /// do not share entries.
        /// </summary>
        private const string C_RECENT_FLASH_CONFIG_MRU_FILES = "UserSettings_MRUListFlash";

        private const double C_COMM_TIMEOUT = 60;


        private const int C_MAX_NUMBER_OF_BUTTONS = 30;
        private const int C_CRITICAL_NUMBER_OF_BUTTONS = 13;
        private const int C_MAX_IMAGE_SIZE = 86;

        private const string C_VERSION_TAG = "Version";
        private const string C_DEVICETYPE_TAG = "DeviceType";
        private const string C_DATA_TAG = "Data";


        private const string C_HSTOUCHTOOL_HELPFILENAME = "HSTouchTool.chm";
        private bool bIsGUILocked;
        private SButtons oButtonList;
        private SFilePath oFilePath;
        private clsMRUHandler oMRU;
        private clsMRUHandler oFlashMRU;

        #region Member(s) for standalone handling
        /// <summary>
        /// Defaults to true; Init reads IsStandaloneApp to decide whether to restore the saved COM
        /// port.
        /// </summary>
        private bool bIsStandaloneApp = true;
        #endregion

        #region Member(s) for parameter handling
        private string strParameterDirectory = "";
        #endregion

        #region Member(s) for flash handling
        private IHexFileParser oHexParser;
        private IFlasher oFlasher;
        private string strFlashImageDirectory = "";
        #endregion


        #region Member(s) for controlbox handling
        private Communication.Communication oComm;
        private IControlBox oControlbox;
        private IBootloader oBootloader;
        #endregion


        #region Member(s) for background thread
        /// <summary>
        /// Connection-check thread states; the field below starts as DISCONNECTED before the thread
        /// is created.
        /// </summary>
        private enum EnThreadState
        {
            CONNECTED,
            CONNECTING,
            DISCONNECTED
        }
        private Thread oConnectionCheckBackgroundThread;
        private EnThreadState oConnectionCheckThreadState = EnThreadState.DISCONNECTED;
        /// <summary>
        /// Stop request for the background thread; ThreadShouldStop is set false in Init just
        /// before Start, and true on form closing and from the Close menu item.
        /// </summary>
        private bool bThreadShouldStop;
        private int iThreadSleepTime = 100;
        private int iThreadInterationSleepTime = 300;
        #endregion

        #region Member(s) for comport handling
        private bool bComPortIsOpen;
        /// <summary>
        /// Default port name, the same value Init falls back to when the saved preference is empty,
        /// malformed or unreadable.
        /// </summary>
        private string sComPort = "COM1";
        #endregion

        #region Member(s) for connection state handling
        private SCBConnectionState oCBConnectionState;
        /// <summary>
        /// Three status images indexed 0 = red, 1 = green, 2 = yellow, loaded in Init; index 0 is
        /// shown at startup.
        /// </summary>
        private Image[] ConnectionImages = new Image[3];
        #endregion

        #region Member(s) for programmer tool strip button.
        private SButton oCurrentButton = new SButton();
        #endregion

        #region Member(s) for key image resources
        /// <summary>
        /// Filled in Init so that each EnKey maps to an image resource name, e.g. EnKey.UP1 maps to
        /// "navigate_up".
        /// </summary>
        private Dictionary<EnKey, string> dicFunctionImageResourceNames = new Dictionary<EnKey, string>();
        /// <summary>
        /// Parallel map from each EnKey to a short ID code, e.g. EnKey.UP1 maps to "U1" and
        /// EnKey.UNKNOWN to "?".
        /// </summary>
        private Dictionary<EnKey, String> dicFunctionIDCode = new Dictionary<EnKey, string>();
        /// <summary>
        /// Resource lookup used for the pin images in frmMain_Shown and the connection images in
        /// Init; GetObject results are cast or converted with as, so a missing name yields null.
        /// </summary>
        private ResourceManager rm = Resources.ResourceManager;
        #endregion
        
        #region Member(s) for thread safe communication with thread containing connection state
        private Object _sync = new Object();
        private Object lockObj = new Object();
        #endregion

        #region Member(s) for static key resources

        private Dictionary<EnKey, Image> dicImages = new Dictionary<EnKey, Image>();
        #endregion

        #region Group View Handling
        private Dictionary<EnKey, ListViewGroup> dicListViewGroups = new Dictionary<EnKey, ListViewGroup>();
        #endregion

        #region Mouse position modification member(s)
        private const int iMaxDisplayPixel = 255;
        private clsDrawObject oCurrentObjectUnderModification;
        private const Byte C_MinDistanceX = 1;
        private const Byte C_MinDistanceY = 1;
        #endregion

        #region Constructor
        /// <summary>
        /// InitializeComponent must run first because everything after it, and every later handler,
        /// uses the designer-created controls.
        /// </summary>
        public frmMain()
        {
            InitializeComponent();
            
            // communication control instance
            this.oComm = new Communication.Communication();

            // ThisFormClosing is attached here in code; it saves settings, disconnects, closes the
            // port and sets the thread stop flag.
            this.FormClosing += ThisFormClosing;
        }
        #endregion

        #region EnhancedDrawingArea.IForm
        /// <summary>
        /// Required by EnhancedDrawingArea.IForm; this form does nothing when asked to refresh
        /// control states.
        /// </summary>
        public void SetStateOfControls()
        {
        }

        /// <summary>
        /// Returns a fresh menu item on each call, not attached to any menu strip of this form.
        /// </summary>
        public ToolStripMenuItem ContextParent()
        {
            return new ToolStripMenuItem();
        }
        #endregion

        #region FormEvent handling
        /// <summary>
        /// Setup is deferred to Load so all controls exist and have their designer sizes when Init
        /// computes splitter distance and layouts.
        /// </summary>
        private void frmMain_Load(object sender, System.EventArgs e)
        {
            Init();
        }

        /// <summary>
        /// Persists the currently selected port so the next standalone start can restore it in
        /// Init.
        /// </summary>
        private void frmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            Properties.Settings.Default.UserSettings_PreferredCOMPort = COMPort;
            Properties.Settings.Default.Save();
        }

        /// <summary>
        /// Restores the normal window state and raises the window, then shows a blue pin when the
        /// form is TopMost and a grey pin otherwise.
        /// </summary>
        private void frmMain_Shown(object sender, EventArgs e)
        {
            WindowState = FormWindowState.Normal;
            BringToFront();

            // Any failure bringing the window forward or loading the pin images is swallowed, so
            // showing the form never fails on it.
            try
            {
                SetForegroundWindowEx(this, TopMost);
                if (TopMost)
                {
                    WindowTopMostToolStripMenuItem.Image = (Image)rm.GetObject("pin_blue");
                }
                else
                {
                    WindowTopMostToolStripMenuItem.Image = (Image)rm.GetObject("pin_grey");
                }
            }
            catch (System.Exception)
            {

            }
        }
        #endregion

        #region Init & Deinit
        private void Init()
        {
            // Only a standalone app restores its port. A saved value is accepted only if it is
            // non-empty and starts with "COM" case-insensitively, e.g. "com3" passes the ToUpper
            // test and is assigned as stored; "USB1" falls back to COM1.
            if (IsStandaloneApp)
            {
                try
                {
                    string sTemp = Properties.Settings.Default.UserSettings_PreferredCOMPort;
                    if (!sTemp.Equals(string.Empty) && sTemp.ToUpper().StartsWith("COM"))
                    {
                        COMPort = Properties.Settings.Default.UserSettings_PreferredCOMPort;
                    }
                    else
                    {
                        COMPort = "COM1";
                    }

                }
                catch (System.Exception)
                {
                    COMPort = "COM1";
                }
            }
            try
            {
                // Main form
                this.Text = C_APPTITLE;

                // Leaves the bottom pane exactly as tall as the logo image, e.g. a 600 px
                // container and a 100 px logo give a splitter distance of 500.
                scBottomSplitContainer.SplitterDistance = scBottomSplitContainer.Height - Resources.logo1001.Height;

                // Image resource names and ID codes of the functions
                dicFunctionImageResourceNames = new Dictionary<EnKey, string>();
                dicFunctionIDCode = new Dictionary<EnKey, string>();

                dicFunctionImageResourceNames.Add(EnKey.UP1, "navigate_up");
                dicFunctionIDCode.Add(EnKey.UP1, "U1");
                dicFunctionImageResourceNames.Add(EnKey.UP2, "navigate_up2");
                dicFunctionIDCode.Add(EnKey.UP2, "U2");
                dicFunctionImageResourceNames.Add(EnKey.DOWN1, "navigate_down");
                dicFunctionIDCode.Add(EnKey.DOWN1, "D1");
                dicFunctionImageResourceNames.Add(EnKey.DOWN2, "navigate_down2");
                dicFunctionIDCode.Add(EnKey.DOWN2, "D2");
                dicFunctionImageResourceNames.Add(EnKey.MEMO1, "Number_1_icon");
                dicFunctionIDCode.Add(EnKey.MEMO1, "1");
                dicFunctionImageResourceNames.Add(EnKey.MEMO2, "Number_2_icon");
                dicFunctionIDCode.Add(EnKey.MEMO2, "2");
                dicFunctionImageResourceNames.Add(EnKey.MEMO3, "Number_3_icon");
                dicFunctionIDCode.Add(EnKey.MEMO3, "3");
                dicFunctionImageResourceNames.Add(EnKey.MEMO4, "Number_4_icon");
                dicFunctionIDCode.Add(EnKey.MEMO4, "4");
                dicFunctionImageResourceNames.Add(EnKey.MEMO5, "Number_5_icon");
                dicFunctionIDCode.Add(EnKey.MEMO5, "5");
                dicFunctionImageResourceNames.Add(EnKey.MEMO6, "Number_6_icon");
                dicFunctionIDCode.Add(EnKey.MEMO6, "6");
                dicFunctionImageResourceNames.Add(EnKey.SKEY, "SKey");
                dicFunctionIDCode.Add(EnKey.SKEY, "S");
                dicFunctionImageResourceNames.Add(EnKey.USER, "users");
                dicFunctionIDCode.Add(EnKey.USER, "USER");
                dicFunctionImageResourceNames.Add(EnKey.UNKNOWN, "help");
                dicFunctionIDCode.Add(EnKey.UNKNOWN, "?");


                //Add functions to selector
                cmbFunctionSelector.Items.Clear();
                // Temporarily lists every EnKey; InitHSTouchUDLayout later clears and refills this
                // combo box with the UD-filtered set.
                foreach (EnKey sillyKey in Enum.GetValues(typeof(EnKey)))
                {
                    cmbFunctionSelector.Items.Add(sillyKey);
                }

                //And choose "UNKNOWN"
                cmbFunctionSelector.SelectedItem = EnKey.UNKNOWN;

            }
            catch
            {
                throw;
            }
            
            // Order matters: other code indexes this array, and 0 (red) is the disconnected image
            // set just below.
            ConnectionImages = new Image[3];
            ConnectionImages[0] = rm.GetObject("plain_red") as Image;
            ConnectionImages[1] = rm.GetObject("plain_green") as Image;
            ConnectionImages[2] = rm.GetObject("plain_yellow") as Image;

            ToolStripDropDownButtonConnected.Image = ConnectionImages[0];

            // Default option states for a fresh session: key lock enabled, auto sleep and
            // EEPROM-write indicator off.
            rbKeyLockEnabled.Checked = true;
            cbAutoSleep10Min.Checked = false;
            cbDecimalPointEEPROMWritingIndicator.Checked = false;

            // Status texts start as "no device"; the control box, revision and using labels are
            // blank until a device is connected.
            ToolStripStatusLabelControlbox.Text = "No device connected";
            ToolStripStatusLabelConfigRev.Text = "";
            ToolStripStatusLabelUsingText.Text = "";


            // All five pen roles use the black pen family for drawing, selected, unselected and
            // user-added objects.
            enhDrawingArea.DrawingPenType = clsDrawingPens.PenType.BLACK;
            enhDrawingArea.SelectedPenType = clsDrawingPens.PenType.SELECTED_OBJECT_BLACK;
            enhDrawingArea.UnSelectedPenType = clsDrawingPens.PenType.UNSELECTED_OBJECT_BLACK;
            enhDrawingArea.UserAddingSelectedPenType = clsDrawingPens.PenType.USER_ADDED_SELECTED_OBJECT_BLACK;
            enhDrawingArea.UserAddingUnSelectedPenType = clsDrawingPens.PenType.USER_ADDED_UNSELECTED_OBJECT_BLACK;


            // Must be created before InitHSTouchUDLayout, which sets DeviceType on it and would
            // otherwise throw NullReferenceException.
            oButtonList = new SButtons();

            // The UD layout is the startup layout, which also rebuilds the function selector for
            // that device type.
            InitHSTouchUDLayout();

            // Both MRU handlers route clicks to the same EventMRUFilePathClick handler, each bound
            // to its own menu item and settings key.
            oMRU = new clsMRUHandler(C_RECENT_CONFIG_MRU_FILES, RecentFilesSubMenuItem, EventMRUFilePathClick);
            oFlashMRU = new clsMRUHandler(C_RECENT_FLASH_CONFIG_MRU_FILES, FlashRecentFilesToolStripMenuItem, EventMRUFilePathClick);
            InitListView();
            InitSensitivityParameter();
            

            InitInterfaceMenu();

            // The port is opened before the connection-check thread is started.
            OpenCOMPort();

            // The stop flag is cleared before Start; IsBackground lets the process exit even if
            // the thread is still running when the form closes.
            ThreadShouldStop = false;
            oConnectionCheckBackgroundThread = new Thread(BackgroundThread);
            oConnectionCheckBackgroundThread.Name = "ConnectionCheckThread";
            oConnectionCheckBackgroundThread.IsBackground = true;
            oConnectionCheckBackgroundThread.Start();

            return;
        }

        /// <summary>
        /// Order: set the device type, filter the selector for it, then apply the fixed UD
        /// geometry.
        /// </summary>
        private void InitHSTouchUDLayout()
        {
            oButtonList.DeviceType = EnHSTouchType.HSTOUCH_UD;
            InitFunctionSelector(EnHSTouchType.HSTOUCH_UD);

            InitHSTouchUDLayoutSizes();
        }

        

        /// <summary>
        /// Fixed UD geometry. The display picture box is 6 px larger in each direction (774x192 vs
        /// 768x186) and offset 3 px up and left (28,27 vs 31,30), so it frames the drawing area
        /// with a 3 px border.
        /// </summary>
        private void InitHSTouchUDLayoutSizes()
        {
            // Drawing area
            enhDrawingArea.Location = new Point(31, 30);
            enhDrawingArea.Size = new System.Drawing.Size(768, 186);

            pbDisplay.Location = new Point(28, 27);
            pbDisplay.Size = new Size(774, 192);
            
            lbl0.Location = new Point(8, 7);
            lblLeftTopEdge.Location = new Point(24, 23);
            
            // Right-aligns lblLD one pixel inside the drawing area's right edge: X = 31 + 768 -
            // lblLD.Width - 1.
            lblLD.Location = new Point(
                    ((Control)enhDrawingArea).Location.X + ((Control)enhDrawingArea).Width - ( lblLD.Width) - 1 ,
                    32
                );

            lblRightBottomEdge.Location = new Point(796, 213);
            lbl255.Location = new Point(755, 223);

            // lighting sensor - position in HSTouchUD
            ctpbLED.Left = (int)(95 * CorrectionX) + ((Control)enhDrawingArea).Left;
            ctpbLED.Top = (int)(75 * CorrectionY) + ((Control)enhDrawingArea).Top;
            ctpbLED.Width = (int)(67 * CorrectionX);
            ctpbLED.Height = (int)(105 * CorrectionY);
        }


        /// <summary>
        /// Same order as the UD layout: device type, selector filtering, then geometry.
        /// </summary>
        private void InitHSTouchILLayout()
        {
            oButtonList.DeviceType = EnHSTouchType.HSTOUCH_IL;

            InitFunctionSelector(EnHSTouchType.HSTOUCH_IL);

            InitHSTouchILLayoutSizes();            
        }

        /// <summary>
        /// Size must be set before Location because the centering below reads enhDrawingArea.Width
        /// and Height; X = background X + background width / 2 - 260 with integer division.
        /// </summary>
        private void InitHSTouchILLayoutSizes()
        {
            // Drawing area
            enhDrawingArea.Size = new System.Drawing.Size(520, 186);
            enhDrawingArea.Location = new Point(
                    lblPanelBackground.Location.X + lblPanelBackground.Width / 2 - enhDrawingArea.Width / 2,
                    lblPanelBackground.Location.Y + lblPanelBackground.Height / 2 - enhDrawingArea.Height / 2
                );

            //HSTouchIL
            pbDisplay.Size = new Size(526, 192);
            // Centers the 526x192 display box on the same background, which leaves the same 3 px
            // frame around the 520x186 drawing area as in the UD layout.
            pbDisplay.Location = new Point(
                lblPanelBackground.Location.X + lblPanelBackground.Width / 2 - pbDisplay.Width / 2,
                lblPanelBackground.Location.Y + lblPanelBackground.Height / 2 - pbDisplay.Height / 2
                );
            
            // Edge labels are placed relative to pbDisplay, so this must follow the pbDisplay
            // positioning above.
            lbl0.Location = new Point(pbDisplay.Location.X - 6, 7);
            lblLeftTopEdge.Location = new Point(pbDisplay.Location.X - 4, pbDisplay.Location.Y - 4);

            // Uses the drawing area location computed above to right-align lblLD one pixel inside
            // its right edge.
            lblLD.Location = new Point(
                    ((Control)enhDrawingArea).Location.X + ((Control)enhDrawingArea).Width - (int)(lblLD.Width) - 1,
                    32
                );

            // Puts the bottom-right marker 6 px inside the display box's bottom-right corner.
            lblRightBottomEdge.Location = new Point(pbDisplay.Location.X + (pbDisplay.Width) - 6, pbDisplay.Location.Y + (pbDisplay.Height) - 6);
            lbl255.Location = new Point(pbDisplay.Location.X + (pbDisplay.Width) - lbl255.Width + 4, 223);

            // lighting sensor - position in HSTouchIL
            ctpbLED.Left = (int)(76.65 * CorrectionX) + ((Control)enhDrawingArea).Left;
            ctpbLED.Top = (int)(55.99 * CorrectionY) + ((Control)enhDrawingArea).Top;
            ctpbLED.Width = (int)(101.69 * CorrectionX);
            ctpbLED.Height = (int)(94.76 * CorrectionY);
        }


        /// <summary>
        /// Uses its own device type and function filter but reuses the IL geometry.
        /// </summary>
        private void InitHSCTouchUDWRKLayout()
        {
            oButtonList.DeviceType = EnHSTouchType.HSCTOUCH_UD_WRK;

            InitFunctionSelector(EnHSTouchType.HSCTOUCH_UD_WRK);

            InitHSCTouchUDWRKLayoutSizes();
        }

        private void InitHSCTouchUDWRKLayoutSizes()
        {
            // look same as HSTouchIL
            InitHSTouchILLayoutSizes();
        }


        /// <summary>
        /// For UD and IL, every key except USER is listed; for HSCTOUCH_UD_WRK, SKEY, USER, UP2 and
        /// DOWN2 are dropped; any other device type lists all keys. Enum order from Enum.GetValues
        /// is kept.
        /// </summary>
        private void InitFunctionSelector(EnHSTouchType oEnHSTouchType)
        {
            
            cmbFunctionSelector.Items.Clear();
            foreach (EnKey sillyKey in Enum.GetValues(typeof(EnKey)))
            {
                bool bAddFunctionToList = true;

                switch (oEnHSTouchType)
                {
                    case EnHSTouchType.HSTOUCH_UD:
                        bAddFunctionToList = !(sillyKey == EnKey.USER);
                        break;
                    case EnHSTouchType.HSTOUCH_IL:
                        bAddFunctionToList = !(sillyKey == EnKey.USER);
                        break;
                    case EnHSTouchType.HSCTOUCH_UD_WRK:
                        switch (sillyKey)
                        {
                            case EnKey.SKEY:
                            case EnKey.USER:
                            case EnKey.UP2:
                            case EnKey.DOWN2:
                                bAddFunctionToList = false;
                                break;
                            default:
                                bAddFunctionToList = true;
                                break;
                        }

                        break;
                    default:
                        bAddFunctionToList = true;
                        break;
                }
                
                if (bAddFunctionToList)
                {
                    cmbFunctionSelector.Items.Add(sillyKey);                    
                }
            }

            // UNKNOWN is selected when present; otherwise the first item, and with an empty list
            // nothing is selected.
            if (cmbFunctionSelector.Items.Contains(EnKey.UNKNOWN))
            {
                cmbFunctionSelector.SelectedItem = EnKey.UNKNOWN;
            }
            else
            {
                if (cmbFunctionSelector.Items.Count > 0)
                {
                    cmbFunctionSelector.SelectedIndex = 0;    
                }
                
            }
        }


        /// <summary>
        /// Settings are saved first, so they persist even if disconnecting fails.
        /// </summary>
        private void ThisFormClosing(object sender, FormClosingEventArgs e)
        {
            Properties.Settings.Default.Save();

            try
            {
                // Disconnect is attempted only when the control box reports Connected; its
                // exceptions are swallowed so closing is never blocked.
                if (ConnectionState.State == EnConnState.Connected)
                {
                    ConnectionState.Controlbox.Disconnect();
                }
                
            }
            catch(System.Exception)
            {
            }
            finally
            {
                // Closing the port sits in finally so it runs whether or not disconnecting threw;
                // its own errors are ignored too.
                try
                {
                    CloseCOMPort();
                }
                catch(System.Exception)
                {
                }
            }

            // Signals the connection-check thread last, after the device and port are released.
            ThreadShouldStop = true;
        }
        #endregion

        #region Main Menu Handling
        /// <summary>
        /// Sets the stop flag before Close; Close then raises FormClosing, which sets it again.
        /// </summary>
        private void CloseMainSubMenuItem_Click(object sender, System.EventArgs e)
        {
            ThreadShouldStop = true;

            Close();
        }
        #endregion

        #region Windows singular tasks
        /// <summary>
        /// Win32 user32 imports for foreground-window and thread-input handling.
        /// </summary>
        [DllImport("User32.dll")]
        private static extern bool SetForegroundWindow(
            IntPtr hWnd
        );


        [DllImport("User32.dll")]
        private static extern int AttachThreadInput(
            IntPtr idAttach,
            IntPtr idAttachTo,
            bool fAttach
        );


        [DllImport("User32.dll")]
        private static extern IntPtr GetForegroundWindow();


        [DllImport("User32.dll")]
        private static extern IntPtr GetWindowThreadProcessId(
            IntPtr hwnd,
            IntPtr lpdwProcessId
        );
        #endregion

        #region ComPort handling
        /// <summary>
        /// Plain rescan without DoDevConCOMPortHandling.
        /// </summary>
        private void ReInitComPortsMenuItem_Click(object sender, System.EventArgs e)
        {
            ReinitCOMPorts(bDevconHandling: false, bDevconForKnownPortsOnly: false);
        }

        /// <summary>
        /// Rescan that runs DoDevConCOMPortHandling once, not per port.
        /// </summary>
        private void ReInitComPortsDevconMenuItem_Click(object sender, System.EventArgs e)
        {
            ReinitCOMPorts(bDevconHandling: true, bDevconForKnownPortsOnly: false);
        }

        /// <summary>
        /// Remembers the selected port, closes it and lists the available ports, optionally runs
        /// DoDevConCOMPortHandling, then rebuilds the interface menu and reopens a port.
        /// </summary>
        public void ReinitCOMPorts(bool bDevconHandling = true, bool bDevconForKnownPortsOnly = false)
        {
            string strSelectedCOMPort = COMPort;
            CloseCOMPort();


            string[] AllPorts = CBCommunicationObject.SerialPort.GetAvailablePorts();

            if (true == bDevconHandling)
            {
                // With bDevconForKnownPortsOnly set, each listed port is handled in turn with a
                // 500 ms pause after each; otherwise a single call with an empty port name is
                // made, also followed by 500 ms.
                if (bDevconHandling & bDevconForKnownPortsOnly)
                {
                    foreach (string strComPort in AllPorts)
                    {
                        DoDevConCOMPortHandling(strComPort, false, false);
                        Thread.Sleep(500);
                    }
                }
                else
                {
                    DoDevConCOMPortHandling("", false, false);
                    Thread.Sleep(500);
                }
            }

            // The interface menu is rebuilt after any devcon handling, so it reflects the port
            // list after that step.
            InitInterfaceMenu();

            try
            {
                // Keeps the previous port if it is still listed; e.g. previously COM3 with ports
                // {COM1, COM4} gives index -1, so the first available port is chosen.
                int elementFound = Array.IndexOf(AllPorts, strSelectedCOMPort);
                if (elementFound >= 0)
                {
                    COMPort = strSelectedCOMPort;
                }
                else
                {
                    SetCOMPortToFirstAvailable(AllPorts);
                }
                
                OpenCOMPort();
            }
            catch(System.Exception)
            {
                // In case the port that was set before got unavailalbe we set it to the first COM port we find.
                SetCOMPortToFirstAvailable(AllPorts);
            }
        }
        #endregion

        #region Control member(s)
        /// <summary>
        /// Designer-created component container and controls, instantiated by InitializeComponent.
        /// </summary>
        private System.ComponentModel.IContainer components;

        internal System.Windows.Forms.StatusStrip sbStatusBar;
        /// <summary>
        /// Shows one of the ConnectionImages entries; Init sets it to the red image.
        /// </summary>
        internal System.Windows.Forms.ToolStripDropDownButton ToolStripDropDownButtonConnected;
        internal System.Windows.Forms.ToolStripStatusLabel ToolStripStatusLabelControlbox;
        internal System.Windows.Forms.ToolStripStatusLabel ToolStripStatusLabelUsingText;
        internal System.Windows.Forms.ToolStripStatusLabel ToolStripStatusLabelConfigRev;
        internal System.Windows.Forms.ToolStripStatusLabel ToolStripInfo;
        internal System.Windows.Forms.ToolStripStatusLabel ToolStripStatusCOMPort;
        internal System.Windows.Forms.MenuStrip mnuMainMenuStrip;
        internal System.Windows.Forms.ToolStripMenuItem FileMainMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem OpenMainSubMenuItem;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator4;
        /// <summary>
        /// Parent menu for the configuration recent-files list managed by oMRU.
        /// </summary>
        internal System.Windows.Forms.ToolStripMenuItem RecentFilesSubMenuItem;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator5;
        internal System.Windows.Forms.ToolStripMenuItem CloseMainSubMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem InterfaceMainMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem CloseCOMMainSubMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem OpenCOMMainSubMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem ToggleCOMMainSubMenuItem;
        internal System.Windows.Forms.ToolStripSeparator ReinitComPortToolStripSeparator;
        internal System.Windows.Forms.ToolStripMenuItem ReInitComPortsMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem ReInitComPortsDevconMenuItem;
        internal System.Windows.Forms.ToolStripSeparator ToolStripMenuItem1;
        internal System.Windows.Forms.ToolStripMenuItem OptionsMainMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem InfoMainMenuItem;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator2;
        internal System.Windows.Forms.ToolStripMenuItem AboutMainSubMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem WindowTopMostToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem SaveMainSubMenuItem;
        private System.Windows.Forms.ToolStripMenuItem SaveAsMainSubMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem HelpMainMenuItem;

        private System.Windows.Forms.SplitContainer scMainSplitContainer;
        private System.Windows.Forms.Panel pnlView;
        private System.Windows.Forms.Panel pnlControl;
        private System.Windows.Forms.SplitContainer scBottomSplitContainer;

        internal System.Windows.Forms.Panel pnlToolBarPanel;
        internal System.Windows.Forms.ToolStrip MainToolStrip;
        
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator3;
        internal System.Windows.Forms.ToolStripButton NewToolStripButton;
        internal System.Windows.Forms.ToolStripButton OpenToolStripButton;
        internal System.Windows.Forms.ToolStripButton SaveToolStripButton;
        internal System.Windows.Forms.ToolStripButton SaveAsToolStripButton;
        internal System.Windows.Forms.ToolStripSeparator toolStripSeparator;
        internal System.Windows.Forms.ToolStripButton CreateToolStripButton;
        internal System.Windows.Forms.ToolStripButton RenameToolStripButton;
        internal System.Windows.Forms.ToolStripButton DuplicateToolStripButton;
        internal System.Windows.Forms.ToolStripButton DeleteToolStripButton;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator6;
        internal System.Windows.Forms.ToolStripButton CutToolStripButton;
        internal System.Windows.Forms.ToolStripButton CopyToolStripButton;
        internal System.Windows.Forms.ToolStripButton PasteToolStripButton;
        internal System.Windows.Forms.ToolStripSeparator FlashToolStripSeparator;
        internal System.Windows.Forms.ToolStripButton OpenFlashFileToolStripButton;
        internal System.Windows.Forms.ToolStripButton FlashFirmwareToolStripButton;
        internal System.Windows.Forms.ToolStripButton FlashDownloadToolStripButton;
        internal System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
        internal System.Windows.Forms.ToolStripButton UploadToolStripButton;
        internal System.Windows.Forms.ToolStripButton DownloadToolStripButton;
        internal System.Windows.Forms.ToolStripLabel CTRevLabel;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator9;
        internal System.Windows.Forms.ToolStripButton HelpToolStripButton;

        private System.Windows.Forms.GroupBox gbKeyLock;
        private System.Windows.Forms.RadioButton rbKeyLockDisabled;
        private System.Windows.Forms.RadioButton rbKeyLockEnabled;
        internal System.Windows.Forms.Button btnRemove;
        internal System.Windows.Forms.Button btnNew;
        internal System.Windows.Forms.Button btnAdd;
        private Garrovik.UserControls.EnhancedLabel elbButtonList;
        private System.Windows.Forms.GroupBox gbNewButton;
        /// <summary>
        /// Contents depend on the active device type and are rebuilt by InitFunctionSelector.
        /// </summary>
        private System.Windows.Forms.ComboBox cmbFunctionSelector;


        private System.Windows.Forms.PictureBox pbButton;
        internal System.Windows.Forms.Button btnButton;

        private System.Windows.Forms.Label lblButton;
        private System.Windows.Forms.Label lblHeightSpot;
        private System.Windows.Forms.Label lblWidthSpot;
        private System.Windows.Forms.Label lblHeight;
        private System.Windows.Forms.Label lblWidth;
        private Garrovik.UserControls.EnhancedTextbox etbHeight;
        private Garrovik.UserControls.EnhancedTextbox etbWidth;
        private System.Windows.Forms.Label lblLeftTopSpot;
        private System.Windows.Forms.Label lblRightBottomSpot;
        private System.Windows.Forms.Label lblY2;
        private System.Windows.Forms.Label lblX2;
        private System.Windows.Forms.Label lblX1;
        private System.Windows.Forms.Label lblY1;
        private Garrovik.UserControls.EnhancedTextbox etbTopLeftY1;
        private Garrovik.UserControls.EnhancedTextbox etbBottomRightX2;
        private Garrovik.UserControls.EnhancedTextbox etbTopLeftX1;
        private Garrovik.UserControls.EnhancedTextbox etbBottomRightY2;
        private Garrovik.UserControls.EnhancedProgressbar epbProgress;

        private System.Windows.Forms.PictureBox pbLD;
        private System.Windows.Forms.PictureBox pbHSTouch2;
        private System.Windows.Forms.PictureBox pbHSTouch1;

        private System.Windows.Forms.Label lblButtonlBackground;

        internal System.Windows.Forms.ToolStripMenuItem FlashMainMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem OpenFlashFileToolStripMenuItem;
        /// <summary>
        /// Parent menu for the flash recent-files list managed by oFlashMRU.
        /// </summary>
        internal System.Windows.Forms.ToolStripMenuItem FlashRecentFilesToolStripMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem FlashImageFileInfoToolStripMenuItem;
        internal System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        internal System.Windows.Forms.ToolStripMenuItem FlashFirmwareToolStripMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem FlashDownloadToolStripMenuItem;
        internal System.Windows.Forms.ToolStripMenuItem FlashContinuousToolStripMenuItem;

        private System.Windows.Forms.ToolStripMenuItem NewMainMenuItem;

        private System.Windows.Forms.ListView lvButtonList;
        private System.Windows.Forms.GroupBox gbListViewView;
        private System.Windows.Forms.RadioButton rbList;
        private System.Windows.Forms.RadioButton rbGroup;

        internal System.Windows.Forms.Button btnTest;
        internal System.Windows.Forms.Button btnClear;
        internal System.Windows.Forms.Button btnTest2;

        /// <summary>
        /// Framing picture box sized 6 px larger than the drawing area in each layout.
        /// </summary>
        private System.Windows.Forms.PictureBox pbDisplay;

        private System.Windows.Forms.Panel pnlDisplay;

        private System.Windows.Forms.GroupBox gbPanel;
        internal System.Windows.Forms.Button btnModify;

        private System.Windows.Forms.ToolStripMenuItem UploadMainSubMenuItem;
        private System.Windows.Forms.ToolStripMenuItem DownloadMainSubMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator8;

        private System.Windows.Forms.Label lblResults;
        private System.Windows.Forms.Button btnSelectPanel;
        private System.Windows.Forms.Button btnAddPanel;
        private System.Windows.Forms.Button btnRemovePanel;
        private System.Windows.Forms.Button btnClearPanel;
        private Garrovik.UserControls.EnhancedLabel elbTools;
        private System.Windows.Forms.Button btnFront;
        private System.Windows.Forms.Button btnBack;
        private System.Windows.Forms.Label lblLD;

        /// <summary>
        /// Drawing surface whose size and position the layout-size methods set per device type.
        /// </summary>
        private Garrovik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea enhDrawingArea;

        private System.Windows.Forms.Label lblLeftTopEdge;
        private System.Windows.Forms.Label lblRightBottomEdge;
        private System.Windows.Forms.Label lbl0;
        private System.Windows.Forms.Label lbl255;

        /// <summary>
        /// Its bounds are the centering reference for the drawing area and display box in the IL
        /// layout.
        /// </summary>
        private System.Windows.Forms.Label lblPanelBackground;
        /// <summary>
        /// Positioned and sized over the drawing area by the layout-size methods, scaled by
        /// CorrectionX and CorrectionY.
        /// </summary>
        private Garrovik.UserControls.ClickThroughPicturebox ctpbLED;

        private System.Windows.Forms.Label lblHintText;
        private System.Windows.Forms.Label lblHint;

        private System.Windows.Forms.Label lblMutScanTime;
        private System.Windows.Forms.Label lblMutTouchThresh;
        private System.Windows.Forms.Label lblSelfScanTime;
        private System.Windows.Forms.Label lblSelfTouchThresh;

        private Garrovik.UserControls.EnhancedTrackbar etbMutScanTime;
        private Garrovik.UserControls.EnhancedTrackbar etbMutTouchThresh;
        private Garrovik.UserControls.EnhancedTrackbar etbSelfScanTime;
        private Garrovik.UserControls.EnhancedTrackbar etbSelfTouchThresh;
        private System.Windows.Forms.ToolStripMenuItem EnableAdvancedSettingsToolStripMenuItem;
        private System.Windows.Forms.RadioButton rbHSTouchIL;
        private System.Windows.Forms.RadioButton rbHSTouchUD;
        private Garrovik.UserControls.EnhancedGroupbox gbTypeSelector;
        private System.Windows.Forms.ToolStripButton VerifyStripButton;
        private System.Windows.Forms.ToolStripMenuItem VerifyStripMenuItem;
        /// <summary>
        /// Radio button for the HSCTOUCH_UD_WRK device type.
        /// </summary>
        private System.Windows.Forms.RadioButton rbHSCTouchUDWRK;
        private System.Windows.Forms.CheckBox cbDecimalPointEEPROMWritingIndicator;
        private System.Windows.Forms.CheckBox cbAutoSleep10Min;
        private Garrovik.UserControls.EnhancedTextbox InnerEnhancedTextbox;
        private Garrovik.UserControls.EnhancedTextbox enhancedTextbox1;
        #endregion

    } // class frmMain : clsDPIAwarenessForm, EnhancedDrawingArea.IForm
} // namespace Garrovik.HSTouchTool
