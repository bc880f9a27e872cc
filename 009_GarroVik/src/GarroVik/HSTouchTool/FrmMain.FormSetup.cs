/*
 * Sets up the main window of a touch-panel configuration tool and switches it between two device
 * families. The constructor builds the communication object. Load runs Init, which fills the
 * key-to-image and key-to-code tables and the selectors, lays out the drawing area, creates the
 * recent-file handlers, opens the preferred serial port and starts a background connection-check
 * thread. The family selector and the parameter tabs both lead into SetGUIModeControls, which
 * shows the matching radio buttons and tabs and picks a layout; AskSwitchGUIMode guards each
 * switch. Closing disconnects, closes the port, raises the thread stop flag and saves the chosen
 * port.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Reflection;
using System.Resources;
using System.Threading;
using System.Windows.Forms;

using GarroVik.Communication;
using GarroVik.Communication.Wrapper.Base.DataTypes;

using GarroVik.UserControls;
using GarroVik.UserControls.EnhancedDrawingArea;



namespace GarroVik.HSTouchTool
{
    public partial class FrmMain : clsDPIAwarenessForm, EnhancedDrawingArea.IForm
    {
        /// <summary>
        /// Checked by IsStandaloneApp: when it is false, Init keeps the current port instead of
        /// loading the saved one, and closing adds one-second pauses.
        /// </summary>
        bool bIsStandaloneApp = true;

        string strParameterDirectory = "";
        string strFlashImageDirectory = "";

        /// <summary>
        /// Starts as DISCONNECTED and is meant for the connection-check thread started at the end
        /// of Init.
        /// </summary>
        EnThreadState oConnectionCheckThreadState = EnThreadState.DISCONNECTED;
        int iThreadSleepTime = 100;
        int iThreadInterationSleepTime = 300;

        string sComPort = "COM1";

        /// <summary>
        /// This map and the next are parallel tables keyed by EnKey, one holding a resource image
        /// name and the other a short ID code; Init rebuilds both from scratch, so Add never meets
        /// a duplicate key.
        /// </summary>
        Dictionary<EnKey, String> dicFunctionImageResourceNames = new Dictionary<EnKey, String>();
        Dictionary<EnKey, String> dicFunctionIDCode = new Dictionary<EnKey, String>();

        /// <summary>
        /// Every image lookup in this file goes through this resource manager by name.
        /// </summary>
        ResourceManager rm = Properties.Resources.ResourceManager;

        /// <summary>
        /// Index 0 is red, 1 is green and 2 is yellow; Init shows index 0 on the connection button
        /// at start-up.
        /// </summary>
        Image[] ConnectionImages = new Image[3];

        SButton oCurrentButton = new SButton();

        /// <summary>
        /// Enables four port kinds (plain COM ports, USB-to-serial converters and two LIN interface
        /// kinds) and disables the other three kinds listed.
        /// </summary>
        SPortFilter filter = new SPortFilter(true)
        {
            LOGIClink = false,
            BluetoothVirtualCOMPorts = false,
            NetComVirtualCOMPorts = false,
            BabyLIN = true,
            COMPorts = true,
            LOGIClinkLIN = true,
            USBToSerialConverter = true
        };

        Dictionary<string, ToolStripMenuItem> dictPortShortcuts = new Dictionary<string, ToolStripMenuItem>();

        /// <summary>
        /// Starts empty, so Init only uses the port menu branch if the list is filled before Load
        /// runs; otherwise it rescans through ReinitCOMPorts.
        /// </summary>
        internal string[] COMPorts = new string[0];

        object _sync = new object();


        /// <summary>
        /// Logging
        /// </summary>
        string logPath = "C:\\LD_Logs\\LDTouchTool.log";
        object lockObj = new object();

        Dictionary<EnKey, Image> dicImages = new Dictionary<EnKey, Image>();
        Dictionary<EnKey, ListViewGroup> dicListViewGroups = new Dictionary<EnKey, ListViewGroup>();
        List<SGestureArea> lstGestureAreaList = new List<SGestureArea>();
        string sPressedKeys = "";

        /// <summary>
        /// Has no body, so calling it changes no control state.
        /// </summary>
        public void SetStateOfControls()
        {
        }

        /// <summary>
        /// Returns a new, empty menu item on every call, so callers never share one parent item.
        /// </summary>
        public ToolStripMenuItem ContextParent()
        {
            return new ToolStripMenuItem();
        }
        #region FormControl


        #region Constructor
        public FrmMain()
        {
            // Must run before any control is used; the communication object is created after it.
            InitializeComponent();

            //The object comm make all communications handling
            oComm = new GarroVik.Communication.Communication();

            // A static member, so the setting applies at the type level and not only to the
            // instance created above.
            GarroVik.Communication.Communication.LegacyDeviceDetection = true;
        }

        #endregion

        #region Events

        #region FormRelated
        private void FrmMain_Load(object sender, EventArgs e)
        {
            // Init reads settings, fills controls and starts the background thread, so it has to
            // run before the version text and scroll setup below.
            Init();

            //Version
            WindowTopMostToolStripMenuItem.Text = "v." + Assembly.GetExecutingAssembly().GetName().Version.ToString(3);

            //Necessary to get scroll bars depending on the Panel1 (renderarea)
            scBottomSplitContainer.Panel1.AutoScroll = false;
            // AutoScroll is turned off, the vertical bar is forced on, and then AutoScroll is
            // turned back on so the panel shows scroll bars for the render area.
            scBottomSplitContainer.Panel1.VerticalScroll.Visible = true;
            scBottomSplitContainer.Panel1.VerticalScroll.Enabled = true;
            scBottomSplitContainer.Panel1.AutoScroll = true;
        }

        /// <summary>
        /// Steps run in order: disconnect if connected, close the port, raise the thread stop flag,
        /// then save the current port. Any exception from the disconnect or the port close is
        /// swallowed so the rest still runs.
        /// </summary>
        private void FrmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // Only a live connection is disconnected; any failure here falls through to the
                // finally block so the port is still closed.
                if (ConnectionState.State == EnConnState.Connected)
                {
                    ConnectionState.Controlbox.Disconnect();
                }
            }
            catch (Exception)
            {
                //To be sure that all particular functions will be closed
            }
            finally
            {
                try
                {
                    // Runs in finally so the port is closed even when the disconnect above threw.
                    CloseCOMPort();

                    //Without sleeping an application occurs in a freezing state, even after closing all tasks
                    if (!IsStandaloneApp) Thread.Sleep(1000);
                }
                catch (Exception)
                { }
            }

            // Raised after the port is closed so the background thread can leave its loop.
            ThreadShouldStop = true;

            // Saves the current port so Init can pick it up on the next standalone start.
            Properties.Settings.Default.UserSettings_PreferredCOMPort = COMPort;
            Properties.Settings.Default.Save();

            //Without sleeping an application occurs in a freezing state, even after closing all tasks
            if (!IsStandaloneApp) Thread.Sleep(1000);
        }

        private void FrmMain_Shown(object sender, EventArgs e)
        {
            // Forces the normal state before bringing the form forward, so a window saved as
            // minimized is shown.
            WindowState = FormWindowState.Normal;

            //Set to front
            BringToFront();

            try
            {
                // Failures here are ignored, because a missing pin image or a failed foreground
                // call only affects how the window looks at start-up.
                SetForegroundWindowEx(this, TopMost);

                if (TopMost)
                {
                    // The pin icon shows the TopMost state: blue when pinned, grey when not.
                    WindowTopMostToolStripMenuItem.Image = (System.Drawing.Image)rm.GetObject("pin_blue");
                }
                else
                {
                    WindowTopMostToolStripMenuItem.Image = (System.Drawing.Image)rm.GetObject("pin_grey");
                }

                //Increase size of rendering area by decreasing the panel1 size of the container
                //It must be executed after the thread of Main form, otherwise the panels are not drawn correctly yet
                scBottomSplitContainer.SplitterDistance = scBottomSplitContainer.Height - GarroVik.HSTouchTool.Properties.Resources.logo1001.Height;
            }
            catch (Exception)
            {
                //Activating the window topmost as startup is not important
            }

            //The use of "Screen.FromControl(this)" leads to an exception at the very first time
            try
            {
                // Keeps the screen the window starts on; CheckScreenMove later compares this
                // screen against the connected monitors.
                oScreen = Screen.FromHandle(Handle);
            }
            catch (Exception)
            {
                //Taking the screen handle will not bring any unsolvable errors.
            }
        }
        #endregion
        #region MainMenu

        #endregion
        #endregion
        #endregion
        #region ProgramAdditionalMethods
        #region FormControlAdditionalMethods
        /// <summary>
        /// Order matters: port choice, key tables, images, defaults, layout, recent-file handlers,
        /// list view, a blank parameter set, port opening and finally the connection-check thread.
        /// An exception while filling the key tables is rethrown, so Load stops before the thread
        /// starts.
        /// </summary>
        private void Init()
        {
            // Only the standalone app reads the saved port; otherwise COMPort keeps whatever it
            // already holds.
            if (IsStandaloneApp)
            {
                try
                {
                    // A saved value is used only when it is non-empty and starts with COM in any
                    // case. For example "com3" passes the check and is stored as "com3", while
                    // "USB0" or an empty value falls back to COM1.
                    string sPortName = Properties.Settings.Default.UserSettings_PreferredCOMPort;

                    //Check if information is possible
                    if (!sPortName.Equals(string.Empty) && sPortName.ToUpper().StartsWith("COM"))
                    {
                        //Use the user preferred
                        COMPort = Properties.Settings.Default.UserSettings_PreferredCOMPort;
                    }
                    else
                    {
                        COMPort = "COM1";
                    }
                }
                catch (Exception)
                {
                    // Any failure while reading the setting, such as a null value, also falls back
                    // to COM1.
                    COMPort = "COM1";
                }
            }
            try
            {
                Text = C_APPTITLE;

                gbLine.Location = new Point(0, 0);

                //Fill dictionaries

                dicFunctionImageResourceNames = new Dictionary<EnKey, string>();
                // Both maps are recreated so that calling Init again does not make Add throw on
                // keys that already exist.
                dicFunctionIDCode = new Dictionary<EnKey, string>();

                dicFunctionImageResourceNames.Add(EnKey.ARROW_UP, "navigate_up");
                dicFunctionIDCode.Add(EnKey.ARROW_UP, "U1");

                dicFunctionImageResourceNames.Add(EnKey.ARROW_UP1, "navigate_up2");
                dicFunctionIDCode.Add(EnKey.ARROW_UP1, "U2");

                dicFunctionImageResourceNames.Add(EnKey.ARROW_DOWN, "navigate_down");
                dicFunctionIDCode.Add(EnKey.ARROW_DOWN, "D1");

                dicFunctionImageResourceNames.Add(EnKey.ARROW_DOWN1, "navigate_down2");
                dicFunctionIDCode.Add(EnKey.ARROW_DOWN1, "D2");

                dicFunctionImageResourceNames.Add(EnKey.ONE, "Number_1_icon");
                dicFunctionIDCode.Add(EnKey.ONE, "1");

                dicFunctionImageResourceNames.Add(EnKey.TWO, "Number_2_icon");
                dicFunctionIDCode.Add(EnKey.TWO, "2");

                dicFunctionImageResourceNames.Add(EnKey.THREE, "Number_3_icon");
                dicFunctionIDCode.Add(EnKey.THREE, "3");

                dicFunctionImageResourceNames.Add(EnKey.FOUR, "Number_4_icon");
                dicFunctionIDCode.Add(EnKey.FOUR, "4");

                dicFunctionImageResourceNames.Add(EnKey.FIVE, "Number_5_icon");
                dicFunctionIDCode.Add(EnKey.FIVE, "5");

                dicFunctionImageResourceNames.Add(EnKey.SIX, "Number_6_icon");
                dicFunctionIDCode.Add(EnKey.SIX, "6");

                dicFunctionImageResourceNames.Add(EnKey.SLEEP, "SKey");
                dicFunctionIDCode.Add(EnKey.SLEEP, "S");

                dicFunctionImageResourceNames.Add(EnKey.USER, "users");
                dicFunctionIDCode.Add(EnKey.USER, "USER");

                dicFunctionImageResourceNames.Add(EnKey.LIFEBELT, "lifebelt");
                dicFunctionIDCode.Add(EnKey.LIFEBELT, "LIFEBELT");

                dicFunctionImageResourceNames.Add(EnKey.UNKNOWN, "help");
                dicFunctionIDCode.Add(EnKey.UNKNOWN, "?");

                //Clear items
                cmbFunctionSelector.Items.Clear();

                // Lists every EnKey value before any device type is known; InitHSTouchUDLayout
                // later refills this list with the UD filter.
                foreach (EnKey oEnKey in Enum.GetValues(typeof(EnKey)))
                {
                    cmbFunctionSelector.Items.Add(oEnKey);
                }

                // UNKNOWN is the neutral choice, so no function is preselected.
                cmbFunctionSelector.SelectedItem = EnKey.UNKNOWN;
            }
            catch
            {
                throw;
            }

            //Easy use images
            ConnectionImages = new Image[3];
            // The as-casts give null, not an exception, if a resource is missing or is not an
            // image.
            ConnectionImages[0] = rm.GetObject("plain_red") as Image;
            ConnectionImages[1] = rm.GetObject("plain_green") as Image;
            ConnectionImages[2] = rm.GetObject("plain_yellow") as Image;

            ToolStripDropDownButtonConnected.Image = ConnectionImages[0];

            //Set the default Key Lock
            rbKeyLockEnabled.Checked = true;

            cbAutoSleep10Min.Checked = false;

            cbDecimalPointEEPROMWritingIndicator.Checked = false;

            //Status and buttons
            ToolStripStatusLabelControlbox.Text = "No device connected";
            ToolStripStatusLabelConfigRev.Text = "";
            ToolStripStatusLabelUsingText.Text = "";


            //Enhanced drawing area
            enhDrawingArea.DrawingPenType = clsDrawingPens.PenType.Rectangle;
            // The pen types set which outline style marks selected, unselected and user-added
            // areas in the drawing area.
            enhDrawingArea.SelectedPenType = clsDrawingPens.PenType.SelectingRectangle;
            enhDrawingArea.UnSelectedPenType = clsDrawingPens.PenType.RectangleDotted;
            enhDrawingArea.UserAddingSelectedPenType = clsDrawingPens.PenType.SelectingRectangleGreen;
            enhDrawingArea.UserAddingUnSelectedPenType = clsDrawingPens.PenType.RectangleDottedRed;

            // The two button lists are kept apart: oButtonList holds the TOUCH family buttons and
            // oButtonList_DMUIC the TOUCH_UI buttons.
            oButtonList = new SButtonImage();
            oButtonList_DMUIC = new SButtonImageDMUI();

            cmbHSType.Items.Clear();
            foreach (EnDeviceFamily value in Enum.GetValues(typeof(EnDeviceFamily)))
            {
                cmbHSType.Items.Add(value);
            }
            // Setting SelectedIndex raises cmbHSType_SelectedIndexChanged, so the first family in
            // the enum is applied through the normal switch path.
            if (cmbHSType.Items.Count > 0)
                cmbHSType.SelectedIndex = 0;

            cmbParameterStructureVersion.Items.Clear();
            foreach (Version version in SButtonImageDMUI.SupportedStructureVersions)
            {
                cmbParameterStructureVersion.Items.Add(version);
            }
            if (cmbParameterStructureVersion.Items.Count > 0)
                cmbParameterStructureVersion.SelectedIndex = 0;

            // The structure version controls start hidden; SetGUIModeControls shows them only for
            // the TOUCH_UI family.
            ParameterStructureVersionToolStripLabel.Visible = false;
            cmbParameterStructureVersion.Visible = false;

            // The UD layout is the start-up default for the TOUCH family.
            InitHSTouchUDLayout();

            oMRU = new clsMRUHandler(C_RECENT_CONFIG_MRU_FILES, RecentFilesSubMenuItem, EventMRUFilePathClick);

            oFlashMRU = new clsMRUHandler(C_RECENT_FLASH_CONFIG_MRU_FILES, FlashRecentFilesToolStripMenuItem, EventMRUFlashFilePathClick);

            InitListView();

            //Default
            EnableAdvancedSettingsToolStripMenuItem.Checked = false;

            EnableImmunityParametertoolStripMenuItem.Checked = false;

            // Starts with an empty parameter set, so AskSwitchGUIMode finds no defined buttons and
            // asks nothing until the user adds some.
            NewParameter();

            // With a known port list, the menu is built and the port is forced into that list
            // before opening. For example, with ports COM3 and COM5 and a saved COM1, the first
            // available port is chosen and then opened.
            if (COMPorts != null && COMPorts.Length > 0)
            {
                InitInterfaceMenu(true, COMPorts);

                try
                {
                    //Just to avoid any exceptions ;-)
                    if (System.Array.IndexOf(COMPorts, COMPort) < 0)
                    {
                        SetCOMPortToFirstAvailable(COMPorts);
                    }

                    OpenCOMPort();
                }
                catch (Exception)
                {
                    // If opening fails, the port falls back to the first one in the list, but no
                    // second open is tried here.
                    SetCOMPortToFirstAvailable(COMPorts);
                }
            }
            else
            {
                // With no known ports, the list is scanned again instead.
                ReinitCOMPorts(false, false);
            }

            // Cleared just before the thread starts so a flag left raised by an earlier close does
            // not end the new loop at once.
            ThreadShouldStop = false;

            // A background thread does not keep the process alive after the form closes.
            oConnectionCheckBackgroundThread = new System.Threading.Thread(BackgroundThread) { Name = "ConnectionCheckThread", IsBackground = true };
            oConnectionCheckBackgroundThread.Start();
        }

        /// <summary>
        /// Sets the UD device type before filling the selector, then applies the UD geometry.
        /// </summary>
        private void InitHSTouchUDLayout()
        {
            oButtonList.DeviceType = EnHSTouchType.HSTOUCH_UD;

            //Init sensor field selector
            InitFunctionSelector(EnHSTouchType.HSTOUCH_UD);

            InitHSTouchUDLayoutSizes();
        }

        private void InitHSTouchUDLayoutSizes()
        {
            // The drawing area gets a fixed 768 by 186 size; the display picture box is 3 pixels
            // larger on each side (774 by 192) and sits 3 pixels up and left of it, so it frames
            // the area.
            enhDrawingArea.Location = new Point(31, C_MAX_NUMBER_OF_BUTTONS);
            enhDrawingArea.Size = new Size(768, 186);

            pbDisplay.Location = new Point(28, 27);
            pbDisplay.Size = new Size(774, 192);

            lbl0.Location = new Point(8, 7);
            lblLeftTopEdge.Location = new Point(24, 23);
            // Right-aligns the label inside the drawing area with a 1-pixel inset: for an area at
            // X 31 and 768 wide, the label's right edge ends at 798.
            lblLD.Location = new Point(enhDrawingArea.Location.X + enhDrawingArea.Width - lblLD.Width - 1, 32);
            lblRightBottomEdge.Location = new Point(796, 213);
            lbl255.Location = new Point(755, 223);

            // The LED box is placed relative to the drawing area, so the area must be positioned
            // first. Offsets are scaled by the correction factors and truncated toward zero; with
            // a factor of 1.0 the box starts at 95 + 31 = 126.
            ctpbLED.Left = (int)(95.0 * CorrectionX) + enhDrawingArea.Left;
            ctpbLED.Top = (int)(75.0 * CorrectionY) + enhDrawingArea.Top;
            ctpbLED.Width = (int)(67.0 * CorrectionX);
            ctpbLED.Height = (int)(105.0 * CorrectionY);
        }

        /// <summary>
        /// Same steps as the UD setup, but with the IL device type and the narrower IL geometry.
        /// </summary>
        private void InitHSTouchILLayout()
        {
            oButtonList.DeviceType = EnHSTouchType.HSTOUCH_IL;

            //Init sensor field selector
            InitFunctionSelector(EnHSTouchType.HSTOUCH_IL);

            InitHSTouchILLayoutSizes();
        }

        /// <summary>
        /// Setup of the new standard SW for all Touch_UI devices
        /// </summary>
        private void InitHSTouchDMUIStandardLayout()
        {
            // Standard TOUCH_UI devices reuse the UD geometry.
            oButtonList_DMUIC.DeviceType = EnDMUIHSTouchType.STANDARD;

            //Init sensor field selector
            InitFunctionSelector(EnDMUIHSTouchType.STANDARD);

            InitHSTouchUDLayoutSizes();
        }

        private void InitHSTouchDMUIEnduranceLayout()
        {
            // Endurance devices also reuse the UD geometry.
            oButtonList_DMUIC.DeviceType = EnDMUIHSTouchType.ENDURANCE;

            //Init sensor field selector
            InitFunctionSelector(EnDMUIHSTouchType.ENDURANCE);

            InitHSTouchUDLayoutSizes();
        }

        private void InitHSTouchDMUIAlveliaLayout()
        {
            // Alvelia devices use the narrower IL geometry instead.
            oButtonList_DMUIC.DeviceType = EnDMUIHSTouchType.ALVELIA;

            //Init sensor field selector
            InitFunctionSelector(EnDMUIHSTouchType.ALVELIA);

            InitHSTouchILLayoutSizes();
        }
        private void InitHSTouchILLayoutSizes()
        {
            // The size must be set before the centring below, because the location is computed
            // from the new width and height.
            enhDrawingArea.Size = new Size(520, 186);
            
            // The area is centred on the background label.
            enhDrawingArea.Location = new Point(lblPanelBackground.Location.X + lblPanelBackground.Width / 2 - enhDrawingArea.Width / 2, lblPanelBackground.Location.Y + lblPanelBackground.Height / 2 - enhDrawingArea.Height / 2);
                        

            pbDisplay.Size = new Size(526, 192);
            // Centred the same way as the drawing area; being 6 pixels larger in each size, it
            // ends up 3 pixels further up and left. For example, with a background at X 0 and 840
            // wide, X is 420 - 263 = 157 against 160 for the area.
            pbDisplay.Location = new Point(lblPanelBackground.Location.X + lblPanelBackground.Width / 2 - pbDisplay.Width / 2, lblPanelBackground.Location.Y + lblPanelBackground.Height / 2 - pbDisplay.Height / 2);

            // The corner labels follow the display box, so they must be set after it is placed.
            lbl0.Location = new Point(pbDisplay.Location.X - 6, 7);
            lblLeftTopEdge.Location = new Point(pbDisplay.Location.X - 4, pbDisplay.Location.Y - 4);
            lblLD.Location = new Point(enhDrawingArea.Location.X + enhDrawingArea.Width - lblLD.Width - 1, 32);
            lblRightBottomEdge.Location = new Point(pbDisplay.Location.X + pbDisplay.Width - 6, pbDisplay.Location.Y + pbDisplay.Height - 6);
            lbl255.Location = new Point(pbDisplay.Location.X + pbDisplay.Width - lbl255.Width + 4, 223);

            // Uses fractional offsets, scaled and truncated like the UD layout; with a factor of
            // 1.0, 76.65 becomes 76.
            ctpbLED.Left = (int)(76.65 * CorrectionX) + enhDrawingArea.Left;
            ctpbLED.Top = (int)(55.99 * CorrectionY) + enhDrawingArea.Top;
            ctpbLED.Width = (int)(101.69 * CorrectionX);
            ctpbLED.Height = (int)(94.76 * CorrectionY);
        }

        /// <summary>
        /// Sets the WRK device type and its selector filter; its geometry matches IL.
        /// </summary>
        private void InitHSCTouchUDWRKLayout()
        {
            oButtonList.DeviceType = EnHSTouchType.HSCTOUCH_UD_WRK;

            //Init sensor field selector
            InitFunctionSelector(EnHSTouchType.HSCTOUCH_UD_WRK);

            InitHSCTouchUDWRKLayoutSizes();
        }

        private void InitHSCTouchUDWRKLayoutSizes()
        {
            // WRK devices share the IL geometry exactly.
            InitHSTouchILLayoutSizes();
        }

        /// <summary>
        /// Rebuilds the function list for a TOUCH family device type. UD and IL hide USER, WRK
        /// hides THREE to SIX, and any other type shows every key. Afterwards UNKNOWN is selected
        /// if it was kept; otherwise the first item is chosen, and an empty list leaves nothing
        /// selected.
        /// </summary>
        private void InitFunctionSelector(EnHSTouchType oEnHSTouchType)
        {
            //All possible key names added in FunctionSelector
            //User Labelling and software provided labels are displayed in brackets

            //Clear items
            cmbFunctionSelector.Items.Clear();

            foreach (EnKey oEnKey in Enum.GetValues(typeof(EnKey)))
            {
                bool bAddItem = true;

                switch (oEnHSTouchType)
                {
                    case EnHSTouchType.HSTOUCH_UD:
                    case EnHSTouchType.HSTOUCH_IL:
                        //(User) Hide the strings
                        if (oEnKey == EnKey.USER)
                        {
                            bAddItem = false;
                        }
                        else
                        {
                            bAddItem = true;
                        }

                        break;

                    case EnHSTouchType.HSCTOUCH_UD_WRK:
                        //Keys 3 to 6 are hidden
                        if ((oEnKey == EnKey.THREE) || (oEnKey == EnKey.FOUR) || (oEnKey == EnKey.FIVE) || (oEnKey == EnKey.SIX))
                        {
                            bAddItem = false;
                        }
                        else
                        {
                            bAddItem = true;
                        }

                        break;

                    default:
                        bAddItem = true;

                        break;
                }

                //Add item
                if (bAddItem)
                {
                    cmbFunctionSelector.Items.Add(oEnKey);
                }
            }

            if ((cmbFunctionSelector.Items.Contains(EnKey.UNKNOWN)))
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
        /// The TOUCH_UI version adds every key for all three device types, then applies the same
        /// default selection as the other overload.
        /// </summary>
        private void InitFunctionSelector(EnDMUIHSTouchType oEnHSTouchType)
        {
            //All possible key names added in FunctionSelector
            //User Labelling and software provided labels are displayed in brackets

            //Clear items
            cmbFunctionSelector.Items.Clear();

            foreach (EnKey oEnKey in Enum.GetValues(typeof(EnKey)))
            {
                // add all objects currently we have no dependencies here
                cmbFunctionSelector.Items.Add(oEnKey);
            }

            if ((cmbFunctionSelector.Items.Contains(EnKey.UNKNOWN)))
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

        private void CloseMainSubMenuItem_Click(object sender, EventArgs e)
        {
            // Raises the stop flag before Close; FormClosing raises it again, so the flag is set
            // however the form is closed.
            ThreadShouldStop = true;
            Close();
        }

        /// <summary>
        /// When the stored screen is no longer among the connected monitors, the window is moved to
        /// the origin and the screen is read again. bScreenMove guards against nesting: a call made
        /// while one is running returns at once, and finally always clears the flag, even after an
        /// exception.
        /// </summary>
        protected void CheckScreenMove()
        {
            //If the window is minimized take the current screen
            if (WindowState == FormWindowState.Minimized) oScreen = Screen.FromHandle(Handle);

            // Moving the window below can raise form events that call back into this method; the
            // flag makes those nested calls do nothing.
            if (!bScreenMove)
            {
                try
                {
                    bScreenMove = true;

                    if (oScreen != null)
                    {
                        Screen oScreenCurrent = oScreen;
                        bool bOnScreen = false;

                        //Check if the window still is on the screen
                        foreach (Screen screen in Screen.AllScreens)
                        {
                            // Screens are matched by device name, so the test fails only when the
                            // stored monitor is no longer attached.
                            if (screen.DeviceName == oScreenCurrent.DeviceName)
                            {
                                bOnScreen = true;

                                break;
                            }
                        }

                        // At most two tries: each one sets the location to the origin, waits 100,
                        // and stops as soon as the location reads back as the origin.
                        if (!bOnScreen)
                        {
                            //At the first time the location not available
                            for (int i = 0; i <= 1; i++)
                            {
                                Location = new Point(0, 0);
                                Thread.Sleep(100);

                                if (Location == new Point(0, 0)) break;
                            }

                            //The next try to get the screen
                            if (Location == new Point(0, 0))
                            {
                                // The screen is refreshed only if the move to the origin took
                                // effect.
                                oScreen = Screen.FromHandle(Handle);
                            }
                        }
                    }
                    else
                    {
                        // With no stored screen yet, the current one is simply taken.
                        oScreen = Screen.FromHandle(Handle);
                    }
                }
                catch (Exception)
                {
                    //Will fill come because it is analyzed while the screen is moving
                }
                finally
                {
                    bScreenMove = false;
                }
            }
        }

        /// <summary>
        /// Each resize rechecks that the window is still on an attached monitor.
        /// </summary>
        private void FrmMain_Resize(object sender, EventArgs e)
        {
            //Check the screen information
            CheckScreenMove();
        }

        private void FrmMain_SizeChanged(object sender, EventArgs e)
        {
        }
        #endregion

        private void cmbHSType_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Compares the chosen family with the current GUI state. When they differ, the user is
        /// asked to confirm; a refusal restores the earlier index. The index is always saved at the
        /// end so the next refusal can return to it.
        /// </summary>
        private void cmbHSType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cmbHSType.Items.Count > 0)
            {
                EnDeviceFamily oEnDeviceType = GetCurrentGUIState();

                // The type check stops a non-family item from being cast; picking the family that
                // is already active does nothing.
                if ((cmbHSType.SelectedItem.GetType() == typeof(EnDeviceFamily)) && (oEnDeviceType != (EnDeviceFamily)cmbHSType.SelectedItem))
                {
                    //Device type changed
                    if (AskSwitchGUIMode(oEnDeviceType))
                    {
                        //Changes confirmed by user
                        SetGUIModeControls((EnDeviceFamily)cmbHSType.SelectedItem);
                        // The follow-up step is chosen from the state read before
                        // SetGUIModeControls ran, not from the newly selected item.
                        switch (oEnDeviceType)
                        {
                            case EnDeviceFamily.TOUCH:
                                RbHSTouchUD_Click(rbHSTouchUD, new EventArgs());
                                break;
                            case EnDeviceFamily.TOUCH_UI:
                                rbLINHSTypeStandard.Checked = true;
                                break;
                            default:
                                break;
                        }

                    }
                    else
                    {
                        //set back the last device type
                        try
                        {
                            // Restores only an index that still exists. Setting SelectedIndex
                            // raises this handler again, and that nested call stores the restored
                            // index.
                            if (cmbHSType.Items.Count - 1 >= iPreviousSelectedIndex)
                            {
                                cmbHSType.SelectedIndex = iPreviousSelectedIndex;
                            }
                        }
                        catch (Exception)
                        {
                            //do nothing
                        }
                    }

                }
            }

            // Runs on every call, including the nested one caused by a restore.
            iPreviousSelectedIndex = cmbHSType.SelectedIndex;
        }

        private void cmbParameterStructureVersion_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Applies the newly chosen structure version together with the current family; for the
        /// TOUCH family the version has no effect.
        /// </summary>
        private void cmbParameterStructureVersion_SelectedIndexChanged(object sender, EventArgs e)
        {
            //the item is selected
            if (cmbParameterStructureVersion.Items.Count > 0)
            {
                SetGUIModeControls((EnDeviceFamily)cmbHSType.SelectedItem, (Version)cmbParameterStructureVersion.SelectedItem);
            }
        }

        /// <summary>
        /// Ask if the GUI mode should be switched, the defined buttons are cleared on confirmation
        /// </summary>
        /// <param name="deviceType"></param>
        /// <returns></returns>
        private bool AskSwitchGUIMode(EnDeviceFamily deviceType)
        {
            // Stays None when no buttons are defined, so the method returns true without a dialog
            // and without clearing anything.
            DialogResult oDialogResult = DialogResult.None;

            // Picks the button list of the given family; callers pass the family being left, so
            // the check concerns the buttons that would be lost.
            SButtonImageAbstract oSButtonImageAbstract = oButtonList;

            if (deviceType == EnDeviceFamily.TOUCH_UI)
            {
                oSButtonImageAbstract = oButtonList_DMUIC;
            }

            if (oSButtonImageAbstract.HasButtonElements)
            {
                int iXSize = 550;
                int iYSize = 400;

                string strTempQuestion = "Do you want to switch? When you proceed your defined button will be cleared.";

                // Cancel is the default button (Button2), so pressing Enter does not clear the
                // buttons.
                MessageDialog oMessageDialog = new MessageDialog("", "Clear Defined Buttons?", strTempQuestion, MessageBoxIcon.Asterisk, MessageBoxButtons.OKCancel, MessageDialog.UserDefaultButtonEnum.Button2, "", iXSize, iYSize, FormStartPosition.CenterParent, false, ScrollBars.Vertical, ScrollBars.None);
                oMessageDialog.tbQuestion.ScrollBars = ScrollBars.Vertical;

                oDialogResult = oMessageDialog.ShowDialog();
            }

            if (oDialogResult == DialogResult.OK)
            {
                // Only a confirmed OK clears the buttons through NewParameter before allowing the
                // switch.
                NewParameter();
                return true;
            }
            else
            {
                if (oDialogResult == DialogResult.Cancel)
                {
                    return false;
                }
            }

            // Reached when no dialog was shown or the dialog returned something other than OK or
            // Cancel, and allows the switch.
            return true;
        }

        /// <summary>
        /// Sets the controls for the current GUI state
        /// </summary>
        private void SetGUIModeControls()
        {
            EnDeviceFamily deviceType = GetCurrentGUIState();
            SetGUIModeControls(deviceType);
        }

        /// <summary>
        /// Sets the controls for the given device family
        /// </summary>
        private void SetGUIModeControls(EnDeviceFamily deviceType)
        {
            // Supplies a structure version for the two-argument overload: the selected one for
            // TOUCH_UI when the list holds a Version, otherwise 0.0.0, which only the TOUCH_UI
            // branch would look at.
            switch (deviceType)
            {
                case EnDeviceFamily.TOUCH:
                    SetGUIModeControls(deviceType, new Version(0, 0, 0));
                    break;
                case EnDeviceFamily.TOUCH_UI:
                    {
                        if ((cmbParameterStructureVersion.Items.Count > 0) && (cmbParameterStructureVersion.SelectedItem != null) && (cmbParameterStructureVersion.SelectedItem.GetType() == typeof(Version)))
                        {
                            SetGUIModeControls(deviceType, (Version)cmbParameterStructureVersion.SelectedItem);
                        }
                        else
                        {
                            SetGUIModeControls(deviceType, new Version(0, 0, 0));
                        }
                        break;
                    }
                default:
                    SetGUIModeControls(deviceType, new Version(0, 0, 0));
                    break;
            }
        }

        /// <summary>
        /// For TOUCH, shows the three TOUCH radio buttons, replays the click that matches the
        /// stored device type (UD when none), hides the TOUCH_UI controls and selects the TOUCH
        /// tab. TOUCH_UI mirrors this and also adjusts controls by structure version. Any other
        /// family changes nothing.
        /// </summary>
        private void SetGUIModeControls(EnDeviceFamily deviceType, Version parameterStructureVersion)
        {
            switch (deviceType)
            {
                case EnDeviceFamily.TOUCH:
                    {
                        rbHSTouchUD.Visible = true;
                        rbHSTouchIL.Visible = true;
                        rbHSCTouchUDWRK.Visible = true;

                        // With no defined buttons the stored device type is ignored and UD is
                        // used.
                        if ((oButtonList != null) & (oButtonList.HasButtonElements))
                        {
                            switch (oButtonList.DeviceType)
                            {
                                case EnHSTouchType.HSTOUCH_UD:
                                    RbHSTouchUD_Click(rbHSTouchUD, new EventArgs());
                                    break;
                                case EnHSTouchType.HSTOUCH_IL:
                                    RbHSTouchIL_Click(rbHSTouchIL, new EventArgs());
                                    break;
                                case EnHSTouchType.HSCTOUCH_UD_WRK:
                                    RbHSCTouchUDWRK_Click(rbHSCTouchUDWRK, new EventArgs());
                                    break;
                                default:
                                    RbHSTouchUD_Click(rbHSTouchUD, new EventArgs());
                                    break;
                            }
                        }
                        else
                        {
                            RbHSTouchUD_Click(rbHSTouchUD, new EventArgs());
                        }


                        rbLINHSTypeStandard.Visible = false;
                        rbLINHSTypeAlvelia.Visible = false;
                        rbLINHSTypeEndurance.Visible = false;

                        //not displayed 
                        ParameterStructureVersionToolStripLabel.Visible = false;
                        cmbParameterStructureVersion.Visible = false;

                        // Keeps the family combo and the tab control in step with the mode just
                        // applied; setting them can raise their change events.
                        if (cmbHSType.Items.Contains(EnDeviceFamily.TOUCH))
                        {
                            cmbHSType.SelectedItem = EnDeviceFamily.TOUCH;
                        }
                        if (etcParameter.Contains(tbTouch))
                        {
                            if (etcParameter.SelectedTab != tbTouch)
                            {
                                etcParameter.SelectedTab = tbTouch;
                            }
                        }


                        break;
                    }
                case EnDeviceFamily.TOUCH_UI:
                    {
                        rbLINHSTypeStandard.Visible = true;
                        rbLINHSTypeAlvelia.Visible = true;
                        rbLINHSTypeEndurance.Visible = true;

                        // Replays the click of the stored TOUCH_UI type so its layout is rebuilt;
                        // with no buttons, Standard is used.
                        if ((oButtonList_DMUIC != null) && (oButtonList_DMUIC.HasButtonElements))
                        {
                            switch (oButtonList_DMUIC.DeviceType)
                            {
                                case EnDMUIHSTouchType.STANDARD:
                                    RbLINHSTypeStandard_Click(rbLINHSTypeStandard, new EventArgs());
                                    break;
                                case EnDMUIHSTouchType.ALVELIA:
                                    RbLINHSTypeAlvelia_Click(rbLINHSTypeAlvelia, new EventArgs());
                                    break;
                                case EnDMUIHSTouchType.ENDURANCE:
                                    RbLINHSTypeEndurance_Click(rbLINHSTypeEndurance, new EventArgs());
                                    break;
                                default:
                                    RbLINHSTypeStandard_Click(rbLINHSTypeStandard, new EventArgs());
                                    break;
                            }
                        }
                        else
                        {
                            RbLINHSTypeStandard_Click(rbLINHSTypeStandard, new EventArgs());
                        }



                        rbHSTouchUD.Visible = false;
                        rbHSTouchIL.Visible = false;
                        rbHSCTouchUDWRK.Visible = false;

                        //displayed
                        ParameterStructureVersionToolStripLabel.Visible = true;
                        cmbParameterStructureVersion.Visible = true;

                        if (cmbHSType.Items.Contains(EnDeviceFamily.TOUCH_UI))
                        {
                            cmbHSType.SelectedItem = EnDeviceFamily.TOUCH_UI;
                        }
                        if (etcParameter.Contains(tbTouchUI))
                        {
                            if (etcParameter.SelectedTab != tbTouchUI)
                            {
                                etcParameter.SelectedTab = tbTouchUI;
                            }
                        }

                        // The TOUCH_UI key-lock group appears from version 2.2.0 upward: 2.2.0
                        // shows it and 2.1.0 hides it.
                        if (parameterStructureVersion.CompareTo(new Version(2, 2, 0)) >= 0)
                        {
                            gbKeylock_TOUCHUI.Visible = true;
                        }
                        else
                        {
                            gbKeylock_TOUCHUI.Visible = false;
                        }

                        //include version specific changes
                        if (parameterStructureVersion.Equals(new Version(2, 2, 0)) || parameterStructureVersion.Equals(new Version(2, 1, 0)) || parameterStructureVersion.Equals(new Version(1, 7, 0)))
                        {
                            // The check stops the same tab from being inserted twice when this
                            // runs more than once.
                            if (!etcTouchLINParameter.TabPages.Contains(tbCapsense))
                            {
                                etcTouchLINParameter.TabPages.Insert(1, tbCapsense);
                            }
                            gbLINNoiseThreshold.Visible = false;

                            if (oButtonList_DMUIC == null)
                            {
                                oButtonList_DMUIC = new SButtonImageDMUI();
                            }
                            oButtonList_DMUIC.StructureVersion = parameterStructureVersion;


                        }
                        else if (parameterStructureVersion.Equals(new Version(1, 5, 0)))
                        {
                            // Version 1.5.0 has no capsense tab but shows the noise threshold
                            // group.
                            if (etcTouchLINParameter.TabPages.Contains(tbCapsense))
                            {
                                etcTouchLINParameter.TabPages.Remove(tbCapsense);
                            }
                            gbLINNoiseThreshold.Visible = true;

                            if (oButtonList_DMUIC == null)
                            {
                                oButtonList_DMUIC = new SButtonImageDMUI();
                            }
                            oButtonList_DMUIC.StructureVersion = parameterStructureVersion;
                        }
                        else
                        {
                            // Any other version only shows a message; the button list keeps its
                            // earlier structure version.
                            ShowResults("Parameter Version not supported", true);
                        }
                        break;
                    }
            }
        }

        #region Events


        #region TabControl tbParameter

        /// <summary>
        /// e.TabPage is the tab being left, so its family is passed to AskSwitchGUIMode; a tab that
        /// is neither of the two counts as TOUCH. A refusal cancels the change and keeps the tab.
        /// </summary>
        private void etcParameter_Deselecting(object sender, TabControlCancelEventArgs e)
        {
            //leaving the Tab
            EnDeviceFamily oNewValue = EnDeviceFamily.TOUCH;

            if (etcParameter.Contains(tbTouch) && (e.TabPage == tbTouch))
            {
                oNewValue = EnDeviceFamily.TOUCH;
            }
            else
                if (etcParameter.Contains(tbTouchUI) && (e.TabPage == tbTouchUI))
                {
                    oNewValue = EnDeviceFamily.TOUCH_UI;
                }
                else
                {
                    oNewValue = EnDeviceFamily.TOUCH;
                }


            if (!AskSwitchGUIMode(oNewValue))
            {
                e.Cancel = true;
            }

        }

        private void etcParameter_Selecting(object sender, TabControlCancelEventArgs e)
        {
            //entering the Tab

        }

        private void etcParameter_Validating(object sender, CancelEventArgs e)
        {
            //validating the Tab

        }

        /// <summary>
        /// After the tab changes, the controls are rebuilt from the current GUI state.
        /// </summary>
        private void etcParameter_SelectedIndexChanged(object sender, EventArgs e)
        {
            //selected TAb has been changed
            SetGUIModeControls();

        }

        #endregion

        private void ReInitComPortsMenuItem_Click(object sender, EventArgs e)
        {
            // Same rescan that Init runs when it has no known port list.
            ReinitCOMPorts(false, false);
        }
        #endregion

        #endregion
    }
}
