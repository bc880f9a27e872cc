/*
 * Connects the main form to the serial link and the firmware flasher, and keeps the button-editor
 * coordinate fields consistent. Menu and toolbar handlers share the IsGUILocked flag as a re-entry
 * guard, then open, close or toggle the port through the communication object; afterwards
 * SetOpenCloseStateOfCOMPortMenu refreshes the cached IsCOMPortOpen that the status-bar code
 * reads. Status text reaches lblResults through ShowResults, which posts to the UI thread so any
 * thread may call it. Flashing starts by loading a hex or .jos image into a parser and clsFlasher
 * pair; FlashFirmware then sets CBConnectionCheckState to FLASHING_TASK and pumps messages until
 * Flashing, which drives the flasher and its progress callbacks, sets PERFORMING_TASK_FINISHED.
 * The coordinate boxes keep left/top not above right/bottom and derive width and height, capped at
 * iMaxDisplayPixel.
 */
using GarroVik.Communication;
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.ObjectData;
using GarroVik.Tools.Utilities;
using GarroVik.UserControls;
using GarroVik.UserControls.EnhancedDrawingArea;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
using System.Xml.XPath;

namespace GarroVik.HSTouchTool
{
    #region FrmMain class
    public partial class FrmMain : clsDPIAwarenessForm, GarroVik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea.IForm
    {

        #region Connection Handling
        /// <summary>
        /// Both accessors are marked Synchronized, so for this instance member they lock on the
        /// form object itself; reads and writes are serialized with the other Synchronized members
        /// here, such as Controlbox, Bootloader and CmbFunctionSelector_SelectedIndexChanged.
        /// </summary>
        private SCBConnectionState ConnectionState
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return oCBConnectionState; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { oCBConnectionState = value; }
        }
        #endregion


        /// <summary>
        /// Contains the image resources of the supported functions
        /// </summary>
        private Dictionary<EnKey, string> FunctionImageResoureName
        {
            // Keys are function keys and values are resource names looked up through rm; GetImage
            // and GetFunctionImageName fall back to the entry keyed by
            // (EnKey)(byte)iMaxDisplayPixel, so that entry must be present or lookups of unlisted
            // keys throw KeyNotFoundException.
            get
            {
                return dicFunctionImageResourceNames;
            }
            set
            {
                dicFunctionImageResourceNames = value;
            }
        }

        /// <summary>
        /// Contains the ID codes of the supported functions
        /// </summary>
        private Dictionary<EnKey, string> FunctionIDCode
        {
            get
            {
                return dicFunctionIDCode;
            }
            set
            {
                dicFunctionIDCode = value;
            }
        }

        /// <summary>
        /// Handle of the ActiveX Control in Charge of Communications
        /// </summary>
        private GarroVik.Communication.Communication CBCommunicationObject
        {
            // The same object is opened and closed by the port handlers and handed to each new
            // clsFlasher in LoadAndParseHexImageFile; a flasher keeps the reference it got at
            // creation even if this property is later reassigned.
            get
            {
                return oComm;
            }
            set
            {
                oComm = value;
            }
        }

        /// <summary>
        /// A <see cref="IControlBox"/> instance that represents the connected ControlBox for the running application.
        /// </summary>
        private GarroVik.Communication.Base.CB.IControlBox Controlbox
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return oControlbox; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { oControlbox = value; }
        }

        /// <summary>
        /// A <see cref="GarroVik.Communication.Base.BL.IBootloader"/> instance that represents the connected ControlBox for the running application.
        /// </summary>
        private GarroVik.Communication.Base.BL.IBootloader Bootloader
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get { return oBootloader; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { oBootloader = value; }
        }

        /// <summary>
        /// Check if the currently defined buttons and functions are up-to-date.
        /// </summary>
        /// <value> true, if there are unsaved changes</value>
        private bool IsDirty
        {
            // Derived from btnModify.Enabled rather than a separate flag, so anything that enables
            // that button, including LockUnlockButtons(true), also makes the form report unsaved
            // changes, and locking makes it report none.
            get { return this.btnModify.Enabled; }
        }

        /// <summary>
        /// Contains the button object currently selected and being edited in the GUI.
        /// </summary>
        private clsDrawObject CurrentObjectUnderModification
        {
            get
            {
                return oCurrentObjectUnderModification;
            }
            set
            {
                oCurrentObjectUnderModification = value;
            }
        }

        /// <summary>
        /// Contains the button object currently selected and being edited in the GUI.
        /// </summary>
        private SButton CurrentButton
        {
            get
            {
                return oCurrentButton;
            }
            set
            {
                oCurrentButton = value;
            }
        }

        /// <summary>
        /// Appends content to a log file and returns whether the write succeeded; any exception,
        /// including a null logPath failing the Equals call, is caught and yields false.
        /// </summary>
        private bool LogErrorLog(string logPath, string content)
        {
            bool Success;
            try
            {
                if (logPath.Equals(String.Empty))
                {
                    logPath = this.logPath;
                }

                // A path with no extension is treated as a folder, so C:\Logs becomes
                // C:\Logs\log.log, while a path such as run.txt is used as given.
                if (!Path.HasExtension(logPath))
                {
                    logPath += "\\log.log";
                }

                // Each entry starts on a new line and ends with a space; AppendAllText creates a
                // missing file but not a missing folder, which throws and returns false.
                File.AppendAllText(logPath, Environment.NewLine + content + " ");
                Success = true;
            }
            catch (Exception ex)
            {
                Success = false;
            }
            return Success;


        }

        #region GUI Functions

        /// <summary>
        /// Flips the always-on-top state and swaps the menu icon to match: pin_blue while pinned,
        /// pin_grey otherwise.
        /// </summary>
        private void WindowTopMostToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.TopMost = !this.TopMost;

            if (this.TopMost == true)
            {
                WindowTopMostToolStripMenuItem.Image = (Bitmap)rm.GetObject("pin_blue");
            }
            else
            {
                WindowTopMostToolStripMenuItem.Image = (Bitmap)rm.GetObject("pin_grey");
            }
        }

        #region Connection Handling

        /// <summary>
        /// This function call EvtCBInfoUpdate inside the parents thread context
        /// </summary>
        public void EvtCBInfoUpdateThreadSafe()
        {
            // From a worker thread the refresh is posted with BeginInvoke and this returns at
            // once; on the UI thread it runs directly. The empty string refreshes the status bar
            // without writing to lblResults, and exceptions such as posting before the window
            // handle exists are swallowed.
            try
            {
                if (InvokeRequired)
                {
                    BeginInvoke(new CallDelegateString(EvtCBInfoUpdate), "");
                }
                else
                {
                    if (this != null)
                    {
                        this.EvtCBInfoUpdate("");
                    }
                }
            }
            catch (Exception)
            {
                // ignore
            }
        }

        /// <summary>
        /// This function call EvtCBInfoUpdate inside the parents thread context
        /// </summary>
        /// <param name="sMessage"></param>
        public void EvtCBInfoUpdateThreadSafe(string sMessage)
        {
            // Same dispatch as the parameterless overload, but a non-empty sMessage is also shown
            // through ShowResults before the status bar is repainted.
            try
            {
                if (InvokeRequired)
                {
                    BeginInvoke(new CallDelegateString(EvtCBInfoUpdate), sMessage);
                }
                else
                {
                    if (this != null)
                    {
                        this.EvtCBInfoUpdate(sMessage);
                    }
                }
            }
            catch (Exception)
            {
                // ignore
            }
        }

        /// <summary>
        /// Repaints the connection status bar from the cached IsCOMPortOpen flag and the current
        /// ConnectionState; it touches controls directly, so it must run on the UI thread, which is
        /// what the ThreadSafe wrappers ensure.
        /// </summary>
        private void EvtCBInfoUpdate(string sMessage)
        {
            if (sMessage != String.Empty)
            {
                ShowResults(sMessage);
            }

            // With the port closed only the icon and the revision labels are reset;
            // ToolStripStatusLabelControlbox keeps whatever SetCOMPortGUIState last wrote, such as
            // COM port closed or COM port not accessible.
            if (IsCOMPortOpen == false)
            {
                this.ToolStripDropDownButtonConnected.Image = (Bitmap)rm.GetObject("plain_red");
                this.ToolStripStatusLabelUsingText.Text = "";
                this.ToolStripStatusLabelConfigRev.Text = "";
                return;
            }

            SCBConnectionState connState = this.ConnectionState;
            // Green shows an application device with its type name, version and config revision,
            // yellow a bootloader with its version only, red no device; a state outside these
            // three cases leaves the bar as it was.
            switch (connState.State)
            {
                case EnConnState.Disconnected:
                    this.ToolStripDropDownButtonConnected.Image = (Bitmap)rm.GetObject("plain_red");
                    this.ToolStripStatusLabelControlbox.Text = "No device connected";
                    this.ToolStripStatusLabelUsingText.Text = "";
                    this.ToolStripStatusLabelConfigRev.Text = "";
                    break;
                case EnConnState.Connected:
                    this.ToolStripDropDownButtonConnected.Image = (Bitmap)rm.GetObject("plain_green");
                    this.ToolStripStatusLabelControlbox.Text = connState.Controlbox.GetDeviceTypeName() + " "
                        + this.ConnectionState.Version.ToString();
                    this.ToolStripStatusLabelUsingText.Text = "using";
                    this.ToolStripStatusLabelConfigRev.Text = "Config-Rev. " + this.ConnectionState.ConfigRevision.ToString();
                    break;
                case EnConnState.BootloaderConnected:
                    this.ToolStripDropDownButtonConnected.Image = (Bitmap)rm.GetObject("plain_yellow");
                    this.ToolStripStatusLabelControlbox.Text = "Bootloader " + this.ConnectionState.Version.ToString();
                    this.ToolStripStatusLabelUsingText.Text = "";
                    this.ToolStripStatusLabelConfigRev.Text = "";
                    break;
            }
        }

        /// <summary>
        /// Calls UpdateUsedCOMPortMenuThreadSafe when the Interface menu item is clicked. The
        /// IsGUILocked guard, reused by the handlers below, drops a click that arrives while
        /// another guarded handler is still running, for example one dispatched by
        /// Application.DoEvents inside FlashFirmware or FlashInfoUpdate; the finally block clears
        /// the flag even if the work throws.
        /// </summary>
        private void InterfaceMainMenuItem_Click(object sender, EventArgs e)
        {
            if (this.IsGUILocked)
            {
                return;
            }
            try
            {
                this.IsGUILocked = true;
                UpdateUsedCOMPortMenuThreadSafe();
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }

        /// <summary>
        /// Probes a port by opening and closing it: true means opening it or reading its BaseStream
        /// threw, false means it opened fine or the probe was skipped.
        /// </summary>
        private bool CheckCOMPortUsedByOtherApp(string sCOM)
        {

            // The probe is skipped for names not starting with COM in any case, and for this app's
            // own port while it is open, since a second open of that port would fail; the own-port
            // match is a case-sensitive compare against COMPort.
            if ((sCOM.ToUpper().StartsWith("COM") == false)
                || ((String.Compare(sCOM, COMPort) == 0) && (IsCOMPortOpen == true)))
            {
                //it's me, no check
                return false;
            }

            bool bInUse = false;
            SerialPort serialPort = new SerialPort();
            Stream baseStream = null;
            try
            {
                serialPort.PortName = sCOM;

                if (!serialPort.IsOpen)
                {
                    serialPort.Open();
                }

                if (serialPort.IsOpen)
                {
                    baseStream = serialPort.BaseStream;//if pcb not connected get Excpetion
                }
            }
            catch (ObjectDisposedException ex)
            {
                bInUse = true;
            }
            catch (UnauthorizedAccessException ex)
            {
                bInUse = true;
            }
            catch (Exception ex)
            {
                // Every exception counts as in use, so a port name that does not exist, whose Open
                // throws, is also reported as in use.
                bInUse = true;
            }
            finally
            {
                // Stream and port are closed in separate try blocks so a failure closing the
                // stream still closes the port; close errors never change the result.
                try
                {
                    if (baseStream != null)
                    {
                        baseStream.Close();
                    }
                }
                catch (Exception ex)
                {
                }
                try
                {
                    serialPort.Close();
                }
                catch (Exception ex)
                {
                }
            }
            return bInUse;
        }

        private void OpenCOMPort()
        {
            // Failures from Open are swallowed; the outcome is read back from PortIsOpen in the
            // next steps instead.
            try
            {

                CBCommunicationObject.Open(COMPort);
            }
            catch (Exception ex)
            {
            }
            // Order matters: SetOpenCloseStateOfCOMPortMenu refreshes IsCOMPortOpen, which
            // SetCOMPortGUIState then reads to pick its label.
            SetOpenCloseStateOfCOMPortMenu();
            SetCOMPortGUIState();
        }

        private void CloseCOMPort()
        {
            // A connected device is told to disconnect before the port under it closes; each of
            // the three steps has its own try so a failure in one never skips the next, and no
            // error reaches the caller.
            try
            {
                if (this.ConnectionState.State == EnConnState.Connected)
                {
                    this.ConnectionState.Controlbox.Disconnect();
                }
            }
            catch (Exception ex)
            {
            }
            try
            {
                CBCommunicationObject.Close();
            }
            catch (Exception ex)
            {
            }

            try
            {
                SetOpenCloseStateOfCOMPortMenu();
                SetCOMPortGUIState();
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Sets the status text from the cached IsCOMPortOpen, so SetOpenCloseStateOfCOMPortMenu
        /// must run first. With the port closed it calls CheckCOMPortUsedByOtherApp, which briefly
        /// opens and closes the selected port, to tell a busy port from a free one; both closed
        /// cases show ConnectionImages[0].
        /// </summary>
        private void SetCOMPortGUIState()
        {
            if (IsCOMPortOpen == true)
            {
                ToolStripStatusLabelControlbox.Text = "COM port opened";
            }
            else
            {
                if (this.CheckCOMPortUsedByOtherApp(this.COMPort))
                {
                    this.ToolStripDropDownButtonConnected.Image = this.ConnectionImages[0];
                    this.ToolStripStatusLabelControlbox.Text = "COM port not accessible";
                }
                else
                {
                    this.ToolStripDropDownButtonConnected.Image = this.ConnectionImages[0];
                    this.ToolStripStatusLabelControlbox.Text = "COM port closed";
                }
            }
        }

        /// <summary>
        /// Shared Click handler of the port submenu items, whose Tag holds the port name; the
        /// sender must be a ToolStripMenuItem. COMPort is reassigned only when the name differs
        /// ignoring case, and a null Tag leaves it unchanged; this handler itself neither opens nor
        /// closes a port, and the dropdown is hidden in every case.
        /// </summary>
        private void EvtCOMPortChange(object sender, EventArgs e)
        {
            ToolStripMenuItem subMenuItem = (ToolStripMenuItem)sender;

            if ((subMenuItem.Tag != null) && (subMenuItem.Tag.ToString().ToUpper() != this.COMPort.ToUpper()))
            {
                this.COMPort = subMenuItem.Tag.ToString();

            }
            this.InterfaceMainMenuItem.HideDropDown();
        }

        /// <summary>
        /// This entry is visible only while the port is closed, as set by
        /// SetOpenCloseStateOfCOMPortMenu.
        /// </summary>
        private void OpenCOMMainSubMenuItem_Click(object sender, EventArgs e)
        {
            if (this.IsGUILocked)
            {
                return;
            }
            try
            {
                this.IsGUILocked = true;
                this.OpenCOMPort();
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }

        /// <summary>
        /// This entry is visible only while the port is open, as set by
        /// SetOpenCloseStateOfCOMPortMenu.
        /// </summary>
        private void CloseCOMMainSubMenuItem_Click(object sender, EventArgs e)
        {
            if (this.IsGUILocked)
            {
                return;
            }
            try
            {
                this.IsGUILocked = true;
                this.CloseCOMPort();
            }
            finally
            {
                this.IsGUILocked = false;
            }

        }

        /// <summary>
        /// Chooses the action from the live PortIsOpen of the communication object rather than the
        /// cached IsCOMPortOpen, so a stale cache cannot pick the wrong one.
        /// </summary>
        private void ToggleCOMMainSubMenuItem_Click(object sender, EventArgs e)
        {
            if (this.IsGUILocked)
            {
                return;
            }
            try
            {
                this.IsGUILocked = true;
                if (CBCommunicationObject.PortIsOpen)
                {
                    this.CloseCOMPort();
                }
                else
                {
                    this.OpenCOMPort();
                }
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }

        /// <summary>
        /// Clicking the status-bar connection icon toggles the port exactly like
        /// ToggleCOMMainSubMenuItem_Click.
        /// </summary>
        private void ToolStripDropDownButtonConnected_Click(object sender, EventArgs e)
        {
            if (this.IsGUILocked)
            {
                return;
            }
            try
            {
                this.IsGUILocked = true;
                if (CBCommunicationObject.PortIsOpen)
                {
                    this.CloseCOMPort();
                }
                else
                {
                    this.OpenCOMPort();
                }
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }

        /// <summary>
        /// The only place in this code that writes IsCOMPortOpen, copying it from PortIsOpen for
        /// EvtCBInfoUpdate, SetCOMPortGUIState, FlashFirmware and Flashing to read; exactly one of
        /// the Open and Close menu entries is visible afterwards.
        /// </summary>
        private void SetOpenCloseStateOfCOMPortMenu()
        {
            if (CBCommunicationObject.PortIsOpen)
            {
                IsCOMPortOpen = true;
                CloseCOMMainSubMenuItem.Visible = true;
                OpenCOMMainSubMenuItem.Visible = false;
            }
            else
            {
                IsCOMPortOpen = false;
                CloseCOMMainSubMenuItem.Visible = false;
                OpenCOMMainSubMenuItem.Visible = true;
            }
        }
        #endregion Connection Handling

        /// <summary>
        /// Shows the image of the selected function in pbButton, holding the form-wide lock that
        /// the Synchronized accessors also use. Items must be EnKey values, since a null selection
        /// cannot be unboxed; keys without an image use the fallback in GetImage(EnKey).
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void CmbFunctionSelector_SelectedIndexChanged(object sender, EventArgs e)
        {
            EnKey oSelectedKey = ((EnKey)((ComboBox)sender).SelectedItem);
            Image oNewImage = GetImage(oSelectedKey);
            this.pbButton.Image = oNewImage;
        }



        /// <summary>
        /// Clicking the preview steps the selector to the next function and wraps: with 5 items,
        /// index 4 becomes 5, which exceeds the last index 4, so it returns to 0, and no selection
        /// (-1) becomes 0. Setting SelectedIndex raises CmbFunctionSelector_SelectedIndexChanged,
        /// which updates the image.
        /// </summary>
        private void PbButton_Click(object sender, EventArgs e)
        {
            int iCurrentIndex = this.cmbFunctionSelector.SelectedIndex;
            int iCountIndex = this.cmbFunctionSelector.Items.Count - 1; // start at 0 so remove one possible index
            iCurrentIndex++;
            if (iCurrentIndex > iCountIndex)
            {
                iCurrentIndex = 0;
            }
            cmbFunctionSelector.SelectedIndex = iCurrentIndex;
        }


        /// <summary>
        /// ResourceManager.GetObject returns null for an unknown name, which yields a null image.
        /// </summary>
        private Image GetImage(string sResourceName)
        {
            return (Image)rm.GetObject(sResourceName);
        }

        /// <summary>
        /// A key with no entry falls back to the image registered under
        /// (EnKey)(byte)iMaxDisplayPixel; if that entry is missing too, the dictionary indexer
        /// throws KeyNotFoundException.
        /// </summary>
        private Image GetImage(EnKey oKey)
        {
            if (FunctionImageResoureName.ContainsKey(oKey))
            {
                return (GetImage(FunctionImageResoureName[oKey]));
            }
            else
            {
                return (GetImage(FunctionImageResoureName[(EnKey)((byte)iMaxDisplayPixel)]));
            }
        }

        /// <summary>
        /// Maps a numeric function index to its resource name. In an unchecked context the byte
        /// cast keeps only the low 8 bits, so 260 looks up key 4. The index equal to
        /// iMaxDisplayPixel is mapped to EnKey.UNKNOWN, and any key without an entry gets the same
        /// fallback name as GetImage(EnKey).
        /// </summary>
        private string GetFunctionImageName(int iIndex)
        {
            string sResourceName;
            EnKey oSelectedKey = (EnKey)((byte)iIndex);
            if ((iIndex == iMaxDisplayPixel) || (iIndex == iMaxDisplayPixel))
            {
                oSelectedKey = EnKey.UNKNOWN;
            }
            if (FunctionImageResoureName.ContainsKey(oSelectedKey))
            {
                sResourceName = FunctionImageResoureName[oSelectedKey];
            }
            else
            {
                sResourceName = FunctionImageResoureName[(EnKey)((byte)iMaxDisplayPixel)];
            }
            return (sResourceName);
        }


        /// <summary>
        /// Orders X1 and X2 and recomputes the width from them. Example: X1 = 120 and X2 = 40 are
        /// swapped to 40 and 120, and the width becomes 80, capped at iMaxDisplayPixel. Non-numeric
        /// or overflowing text makes Convert.ToInt32 throw before anything is written, so all three
        /// boxes keep their text.
        /// </summary>
        private void NormalizeXWidth()
        {
            try
            {
                // If right is smaller then left, exchange the values:
                int iLeft = System.Convert.ToInt32(etbTopLeftX1.Text);
                int iRight = System.Convert.ToInt32(etbBottomRightX2.Text);
                if (iLeft > iRight)
                {
                    etbTopLeftX1.Text = iRight.ToString();
                    etbBottomRightX2.Text = iLeft.ToString();
                }
                //Update Width
                etbWidth.Text = (Math.Min(Math.Abs(iRight - iLeft), iMaxDisplayPixel)).ToString();
            }
            catch (Exception ex)
            {
                // ignore
            }
        }

        /// <summary>
        /// Runs when the width box is edited: X2 is moved to X1 plus the typed width, capped at
        /// iMaxDisplayPixel, and then NormalizeXWidth recomputes the width from the corners.
        /// Example: X1 = 10 and width 50 give X2 = 60 and width 50 again; if the cap cuts X2 short,
        /// the rewritten width shrinks to match.
        /// </summary>
        private void NormalizeWidthX()
        {
            try
            {
                // If right is smaller then left, exchange the values:
                int iLeft = System.Convert.ToInt32(etbTopLeftX1.Text);
                int iRight = System.Convert.ToInt32(etbBottomRightX2.Text);
                if (iLeft > iRight)
                {
                    etbTopLeftX1.Text = iRight.ToString();
                    etbBottomRightX2.Text = iLeft.ToString();
                }
                int iWidth = System.Convert.ToInt32(etbWidth.Text);
                etbBottomRightX2.Text = (Math.Min(iLeft + iWidth, iMaxDisplayPixel)).ToString();

                NormalizeXWidth();
            }
            catch (Exception ex)
            {
                // ignore
            }
        }


        /// <summary>
        /// Vertical twin of NormalizeXWidth: Y1 = 90 and Y2 = 30 become 30 and 90 with height 60,
        /// capped at iMaxDisplayPixel; parse errors leave the boxes unchanged.
        /// </summary>
        private void NormalizeYHeight()
        {
            try
            {
                // If bottom is smaller then top, exchange the values:
                int iTop = System.Convert.ToInt32(etbTopLeftY1.Text);
                int iBottom = System.Convert.ToInt32(etbBottomRightY2.Text);
                if (iTop > iBottom)
                {
                    etbTopLeftY1.Text = iBottom.ToString();
                    etbBottomRightY2.Text = iTop.ToString();
                }
                //Update Height
                etbHeight.Text = (Math.Min(Math.Abs(iBottom - iTop), iMaxDisplayPixel)).ToString();
            }
            catch (Exception ex)
            {
                // ignore
            }
        }

        /// <summary>
        /// Vertical twin of NormalizeWidthX: Y2 is set to Y1 plus the typed height, capped at
        /// iMaxDisplayPixel, and the height is then recomputed from Y1 and Y2.
        /// </summary>
        private void NormalizeHeightY()
        {
            try
            {
                int iTop = System.Convert.ToInt32(etbTopLeftY1.Text);
                int iBottom = System.Convert.ToInt32(etbBottomRightY2.Text);
                if (iTop > iBottom)
                {
                    etbTopLeftY1.Text = iBottom.ToString();
                    etbBottomRightY2.Text = iTop.ToString();
                }
                int iHeight = System.Convert.ToInt32(etbHeight.Text);
                etbBottomRightY2.Text = (Math.Min(iTop + iHeight, iMaxDisplayPixel)).ToString();
                NormalizeYHeight();
            }
            catch (Exception ex)
            {
                // ignore
            }
        }

        /// <summary>
        /// Each coordinate box normalizes as focus leaves it: the corner boxes derive the size from
        /// the corners, and the size boxes move the bottom-right corner. None of them set e.Cancel,
        /// so bad input never keeps focus in the box.
        /// </summary>
        private void EtbTopLeftY1_Validating(object sender, CancelEventArgs e)
        {
            NormalizeYHeight();
        }

        private void EtbTopLeftX1_Validating(object sender, CancelEventArgs e)
        {
            NormalizeXWidth();
        }

        private void EtbBottomRightX2_Validating(object sender, CancelEventArgs e)
        {
            NormalizeXWidth();
        }

        private void EtbBottomRightY2_Validating(object sender, CancelEventArgs e)
        {
            NormalizeYHeight();
        }

        private void EtbWidth_Validating(object sender, CancelEventArgs e)
        {
            NormalizeWidthX();
        }

        private void EtbHeight_Validating(object sender, CancelEventArgs e)
        {
            NormalizeHeightY();
        }

        /// <summary>
        /// Depends on FlashData as well, because LoadAndParseHexImageFile creates a new parser and
        /// flasher before reading, even when the read then fails.
        /// </summary>
        private bool IsFlashImageLoaded
        {
            get
            {
                return ((oHexParser != null) && (oFlasher != null) && (oHexParser.FlashData != null));
            }
        }

        /// <summary>
        /// FlashFirmware locks before its checks and unlocks in its finally block, so these
        /// controls come back on every exit path.
        /// </summary>
        private void LockUnlockControls(bool bUnlock)
        {
            gbTypeSelector.Enabled = bUnlock;
            mnuMainMenuStrip.Enabled = bUnlock;
            MainToolStrip.Enabled = bUnlock;
            LockUnlockButtons(bUnlock);
        }

        private void LockUnlockButtons(bool bUnlock)
        {
            enhDrawingArea.Enabled = bUnlock;
            btnSelectPanel.Enabled = bUnlock;
            btnAddPanel.Enabled = bUnlock;
            btnFront.Enabled = bUnlock;
            btnBack.Enabled = bUnlock;
            btnRemovePanel.Enabled = bUnlock;
            btnClearPanel.Enabled = bUnlock;
            btnNew.Enabled = bUnlock;
            btnAdd.Enabled = bUnlock;
            btnRemove.Enabled = bUnlock;
            btnClear.Enabled = bUnlock;
            btnModify.Enabled = bUnlock;
            lvButtonList.Enabled = bUnlock;
            cmbFunctionSelector.Enabled = bUnlock;
            pbButton.Enabled = bUnlock;
            etbBottomRightX2.Enabled = bUnlock;
            etbBottomRightY2.Enabled = bUnlock;
            etbHeight.Enabled = bUnlock;
            etbWidth.Enabled = bUnlock;
            etbTopLeftX1.Enabled = bUnlock;
            etbTopLeftY1.Enabled = bUnlock;
            gbKeyLock.Enabled = bUnlock;
            // Unlocking does not simply enable the advanced fields: the sensitivity fields follow
            // EnableAdvancedSettingsToolStripMenuItem and the immunity group follows
            // EnableImmunityParametertoolStripMenuItem, so a full unlock keeps unchecked options
            // disabled.
            if (!bUnlock)  //Lock---Advanced Settings
            {
                this.lblMutScanTime.Enabled = bUnlock;
                this.etbMutScanTime.Enabled = bUnlock;
                this.lblMutTouchThresh.Enabled = bUnlock;
                this.etbMutTouchThresh.Enabled = bUnlock;

                this.lblSelfScanTime.Enabled = bUnlock;
                this.etbSelfScanTime.Enabled = bUnlock;
                this.lblSelfTouchThresh.Enabled = bUnlock;
                this.etbSelfTouchThresh.Enabled = bUnlock;
                gbImmunityParameter.Enabled = bUnlock;
            }
            else//Unlock according to the conditions of toolstripMenuItem
            {
                this.lblMutScanTime.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
                this.etbMutScanTime.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
                this.lblMutTouchThresh.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
                this.etbMutTouchThresh.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;

                this.lblSelfScanTime.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
                this.etbSelfScanTime.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
                this.lblSelfTouchThresh.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
                this.etbSelfTouchThresh.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
                gbImmunityParameter.Enabled = EnableImmunityParametertoolStripMenuItem.Checked;
            }
        }

        /// <summary>
        /// Returns the chosen path, or an empty string when the dialog is cancelled;
        /// LoadAndParseHexImageFile relies on that empty string to detect a cancel. bAllowZipFiles
        /// adds *.zip to the filter list.
        /// </summary>
        private string ChooseFlashImageFileOpenDialog(bool bAllowZipFiles)
        {
            string sFilePath = "";
            // Choose the file name of the flash image:
            OpenFileDialog ofd = new OpenFileDialog();
            ofd.CheckFileExists = true;
            ofd.CheckPathExists = true;
            ofd.AddExtension = true;
            ofd.Multiselect = false;
            ofd.RestoreDirectory = false;
            if (bAllowZipFiles)
            {
                ofd.Filter = "Flash image/container files (*.hex, *.jos, *.zip)|*.hex;*.jos;*.zip|Flash image files (*.hex)|*.hex|Flash container files (*.jos)|*.jos|Zipped files (*.zip)|*.zip";
            }
            else
            {
                ofd.Filter = "Flash image/container files (*.hex, *.jos)|*.hex;*.jos|Flash image files (*.hex)|*.hex|Flash container files (*.jos)|*.jos";
            }
            ofd.DefaultExt = "hex";
            ofd.Title = "Please choose a flash image file...";


            // The last folder is reused only if it still exists; otherwise the dialog picks its
            // own start folder.
            if (Directory.Exists(strFlashImageDirectory))
            {
                ofd.InitialDirectory = strFlashImageDirectory;
            }
            if (ofd.ShowDialog() == DialogResult.OK)
            {
                //Store last directory, if file exists (not for remote archive, like zip files)
                if (clsSysInfo.isStartedOnVistaOrHigher())
                {
                    // The folder is saved only when the returned path exists as a file on disk;
                    // otherwise strFlashImageDirectory keeps its old value.
                    if (File.Exists(ofd.FileName))
                    {
                        strFlashImageDirectory = Path.GetDirectoryName(ofd.FileName);
                    }
                }
                else
                {
                    // On older systems the process current directory is stored instead of the
                    // folder of the chosen file.
                    strFlashImageDirectory = Environment.CurrentDirectory;
                }
                sFilePath = ofd.FileName;
            }
            else
            {
                sFilePath = "";
            }

            return sFilePath;
        }

        /// <summary>
        /// Asks for a file and loads it; a cancel is reported as (enCommunicationErrors)(-1), the
        /// value FlashFirmware treats as a silent abort with no error message.
        /// </summary>
        private enCommunicationErrors LoadAndParseHexImageFile()
        {
            lblResults.Text = "";
            string sFilePath = ChooseFlashImageFileOpenDialog(true);
            if (sFilePath == string.Empty)
            {
                this.ShowResults("User Cancel");
                return ((enCommunicationErrors)(-1));
            }

            return LoadAndParseHexImageFile(sFilePath);
        }

        /// <summary>
        /// Picks a parser by extension, wires a fresh clsFlasher to it and reads the image; returns
        /// OK, the reader's error, or (enCommunicationErrors)(-9) when the file does not exist.
        /// </summary>
        private enCommunicationErrors LoadAndParseHexImageFile(string sFilePath)
        {
            enCommunicationErrors eResult = enCommunicationErrors.OK;
            bool isContainer = false;
            if (File.Exists(sFilePath))
            {
                // Only a .jos extension, in any letter case, selects the SolleDex parser; every
                // other extension, .zip included, goes to IntelHexFileParser.
                if (Path.GetExtension(sFilePath).Replace(".", "").ToLower() == "jos")
                {
                    this.oHexParser = new GarroVik.FlashTool.Parser.SolleDex();
                    isContainer = true;
                }
                else
                {
                    this.oHexParser = new GarroVik.FlashTool.Parser.IntelHexFileParser();
                }
                // The flasher shares the form's communication object and reports progress text
                // through FlashInfoUpdate; both objects replace the previous ones here, before the
                // read is attempted.
                this.oFlasher = new GarroVik.FlashTool.clsFlasher(this.oHexParser) { CBCommunicationObject = this.CBCommunicationObject };
                this.oFlasher.InfoUpdateDelegate = FlashInfoUpdate;

                if (isContainer)//jos parsen
                {
                    string sContents = string.Empty;
                    // For a .jos file the Images.xml entry is read as text with the Encr option
                    // and then parsed from that string; the file path is stored on the parser only
                    // after that read succeeds.
                    eResult = GarroVik.ObjectData.clsFileTypes.loadZipFileToString(GarroVik.ObjectData.clsFileTypes.EnumEncr.Encr, ref sContents, sFilePath, "Images.xml");
                    if (eResult == enCommunicationErrors.OK)
                    {
                        eResult = (enCommunicationErrors)oFlasher.ReadFlashImageString(sContents);
                        this.oFlasher.FlashImageParser.FilePath = sFilePath;
                    }
                }
                else
                {
                    eResult = (enCommunicationErrors)oFlasher.ReadFlashImageFile(sFilePath);
                }
                if (eResult != enCommunicationErrors.OK)
                {
                    ShowResults("Error Loading FlashImage File: " + eResult.ToString(), true);
                }
                else  // Add this path name to the MRU list but only if load was OK
                {
                    // Only a successful load reaches the MRU list, and the info menu item is
                    // enabled exactly when eResult is OK.
                    oFlashMRU.AddMRUFilePath(sFilePath);
                    ShowResults("Success");
                }
                this.FlashImageFileInfoToolStripMenuItem.Enabled = (eResult == enCommunicationErrors.OK ? true : false);
            }
            else
            {
                this.FlashImageFileInfoToolStripMenuItem.Enabled = false;
                ShowResults("File Not Found", true);
                eResult = (enCommunicationErrors)(-9);
            }
            return (eResult);
        }

        /// <summary>
        /// Progress text callback of the flasher. ShowResults only posts the update, so DoEvents
        /// lets the posted text paint when this runs on the UI thread; it can also dispatch other
        /// queued input, which the IsGUILocked guard and the locked controls keep out.
        /// </summary>
        private void FlashInfoUpdate(string strFlashToolInfo)
        {
            this.ShowResults(strFlashToolInfo, false);
            Application.DoEvents();
        }

        /// <summary>
        /// The toolbar button and the menu item both run the interactive load under the GUI guard;
        /// the result is only shown through ShowResults.
        /// </summary>
        private void OpenFlashFileToolStripButton_Click(object sender, EventArgs e)
        {
            if (this.IsGUILocked)
            {
                return;
            }
            try
            {
                this.IsGUILocked = true;
                LoadAndParseHexImageFile();
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }

        private void OpenFlashFileToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (this.IsGUILocked)
            {
                return;
            }
            try
            {
                this.IsGUILocked = true;
                LoadAndParseHexImageFile();
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }

        /// <summary>
        /// Invoke blocks the caller until the UI thread has applied the update; a value of 0 hides
        /// the label, so 0 also serves as the reset that Flashing uses before and after a run.
        /// </summary>
        private void PercentageProgressUpdate(int iPercentage)
        {
            // This function needs to be thread-safe, because it is called from the bootloader communication thread.
            Invoke(new MethodInvoker(() =>
             {
                 lblPercentage.Visible = (iPercentage == 0 ? false : true);
                 lblPercentage.Text = iPercentage.ToString() + "%";
             }));
        }

        /// <summary>
        /// Shows progress as actual/total, e.g. 2 and 5 give 2/5; an actual device of 0 hides the
        /// label whatever the total.
        /// </summary>
        private void DeviceCountProgressUpdate(int iActualDevice, int iDeviceCount)
        {
            // This function needs to be thread-safe, because it is called from the bootloader communication thread.
            Invoke(new MethodInvoker(() =>
            {
                lblDeviceCount.Visible = (iActualDevice == 0 ? false : true);
                lblDeviceCount.Text = iActualDevice.ToString() + "/" + iDeviceCount.ToString();
            }));
        }


        /// <summary>
        /// Runs on the UI thread: checks the port, loads an image if none is loaded, then sets
        /// CBConnectionCheckState to FLASHING_TASK and waits. The return value covers only these
        /// checks; the flash outcome is reported by Flashing through ShowResults.
        /// </summary>
        private enCommunicationErrors FlashFirmware()
        {
            enCommunicationErrors eError = (enCommunicationErrors.OK);

            // At first, lock the user controls:
            LockUnlockControls(false);

            try
            {
                // Returning from inside the try still runs the finally block, so the controls are
                // unlocked and the state set to FINISHED_TASK on every early exit.
                if (IsCOMPortOpen == false)
                {
                    this.ShowResults("Error: COM port closed", true);
                    return (enCommunicationErrors)((short)-15);
                }
                if (this.IsFlashImageLoaded == false)
                {
                    eError = LoadAndParseHexImageFile();
                }

                // The -1 from a cancelled file dialog ends the attempt without an error message;
                // any other non-OK code is shown in red.
                if (eError == ((enCommunicationErrors)(-1L)))
                {
                    return eError;
                }
                else if (eError != enCommunicationErrors.OK)
                {
                    this.ShowResults("Error: " + eError.ToString(), true);
                    return eError;
                }
                // Checked again because a load that returns OK must also have produced flash data
                // before flashing starts.
                if (this.IsFlashImageLoaded == false)
                {
                    eError = (enCommunicationErrors)(-180);
                    ShowResults("Error: " + eError.ToString(), true);
                    return eError;
                }

                if (oFlasher == null)
                {
                    eError = (enCommunicationErrors)(-255);
                    ShowResults("Error: " + eError.ToString(), true);
                    return eError;
                }

                // ----------------------- The flashing --------------
                ShowResults("Flashing Firmware...");
                epbProgress._AutoProgress = true;

                // Setting FLASHING_TASK hands the work over; the loop then pumps messages every 10
                // ms until PERFORMING_TASK_FINISHED appears, which Flashing sets in its finally
                // block. The loop has no timeout, so it ends only once that value is written.
                this.CBConnectionCheckState = EnThreadState.FLASHING_TASK;

                // Waiting for task finished.
                while (this.CBConnectionCheckState != EnThreadState.PERFORMING_TASK_FINISHED)
                {
                    Application.DoEvents();
                    Thread.Sleep(10);
                }
            }
            finally
            {
                // FINISHED_TASK is written last so the state no longer shows a running flash after
                // a normal finish, an early return or an exception.
                this.CBConnectionCheckState = EnThreadState.FINISHED_TASK;
                LockUnlockControls(true);
            }
            return eError;
        }

        public void ShowResults(string sMessage)
        {
            ShowResults(sMessage, false);
        }

        /// <summary>
        /// Posts to lblResults with BeginInvoke, so it may be called from any thread and returns
        /// before the label changes; messages posted in a row are applied in order, the last one
        /// staying visible. The label's window handle must already exist.
        /// </summary>
        public void ShowResults(string sMessage, bool bError)
        {
            lblResults.BeginInvoke(new CallDelegateShowError(this.ShowResult), sMessage, bError);

        }
        /// <summary>
        /// Runs on the UI thread; red marks errors and green everything else, plain progress text
        /// included.
        /// </summary>
        private void ShowResult(string sMessage, bool bError)
        {
            if (bError)
            {
                lblResults.ForeColor = Color.Red;
            }
            else
            {
                lblResults.ForeColor = Color.Green;
            }
            lblResults.Text = sMessage;
        }

        /// <summary>
        /// Flashes the loaded image for DEVICE_CLASS_HS_TOUCHTOOL while holding lockObj. Whatever
        /// happens, the finally block sets PERFORMING_TASK_FINISHED, which ends FlashFirmware's
        /// wait loop.
        /// </summary>
        private void Flashing()
        {
            try
            {
                Monitor.Enter(this.lockObj);
                // A closed port returns early, but the finally block still signals completion so
                // the waiting FlashFirmware is released.
                if (IsCOMPortOpen == false)
                {
                    this.ShowResults("COM Port Closed!", true);
                    return;
                }
                this.ShowResults("Flashing Firmware...");
                this.epbProgress._AutoProgress = true;

                // The progress labels are reset, which hides them, before the callbacks are
                // attached, so values from a previous run do not show.
                this.PercentageProgressUpdate(0);
                this.DeviceCountProgressUpdate(0, 0);

                // Callbacks are added here and removed in the finally block, so repeated runs do
                // not stack duplicate handlers on the same flasher; after the early return,
                // removing handlers that were never added does nothing.
                this.oFlasher.PercentageUpdateDelegate += this.PercentageProgressUpdate;
                this.oFlasher.DeviceCountUpdate += this.DeviceCountProgressUpdate;

                ECommunicationError eResult = this.oFlasher.FlashFirmware(EDeviceClasses.DEVICE_CLASS_HS_TOUCHTOOL);

                this.epbProgress._AutoProgress = false;
                // An enum value of 0 is the flasher's success result; any other value is shown by
                // name in red.
                if (eResult == 0)
                {
                    this.ShowResults("Finished Flashing Firmware Successfully!");
                }
                else
                {
                    this.ShowResults("Error: " + eResult.ToString(), true);
                }
            }
            finally
            {
                this.oFlasher.PercentageUpdateDelegate -= this.PercentageProgressUpdate;
                this.oFlasher.DeviceCountUpdate -= this.DeviceCountProgressUpdate;

                this.PercentageProgressUpdate(0);
                this.DeviceCountProgressUpdate(0, 0);
                this.CBConnectionCheckState = EnThreadState.PERFORMING_TASK_FINISHED;
                Monitor.Exit(this.lockObj);
            }
        }

        /// <summary>
        /// Shows the loaded image description, taken from the parser's ToString, in a 550 by 400
        /// dialog with a vertical scroll bar; does nothing when no image is loaded.
        /// </summary>
        private void ShowFlashImageFileInfo()
        {
            if (this.IsFlashImageLoaded == true)
            {
                int iWidth = 550;
                int iHeight = 400;
                string strFlashImageInfo = this.oHexParser.ToString();
                MessageDialog dlg = new MessageDialog("",
                                                      "Flash Image File Info",
                                                      strFlashImageInfo,
                                                      MessageBoxIcon.Information,
                                                      MessageBoxButtons.OK,
                                                      MessageDialog.UserDefaultButtonEnum.Button2,
                                                      "",
                                                      iWidth,
                                                      iHeight,
                                                      FormStartPosition.CenterParent,
                                                      false,
                                                      ScrollBars.Vertical,
                                                      ScrollBars.None);
                dlg.tbQuestion.ScrollBars = ScrollBars.Vertical;
                dlg.ShowDialog();
            }
        }

        private void FlashImageFileInfoToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (this.IsGUILocked)
            {
                return;
            }
            try
            {
                this.IsGUILocked = true;
                this.ShowFlashImageFileInfo();
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }

        /// <summary>
        /// The toolbar button and the menu item both start FlashFirmware under the GUI guard; its
        /// return code is not used because errors are already shown through ShowResults.
        /// </summary>
        private void FlashFirmwareToolStripButton_Click(object sender, EventArgs e)
        {
            if (this.IsGUILocked)
            {
                return;
            }
            try
            {
                this.IsGUILocked = true;
                this.FlashFirmware();
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }

        private void FlashFirmwareToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (this.IsGUILocked)
            {
                return;
            }
            try
            {
                this.IsGUILocked = true;
                this.FlashFirmware();
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }

        private void FlashDownloadToolStripButton_Click(object sender, EventArgs e)
        {
            if (this.IsGUILocked)
            {
                return;
            }
            try
            {
                this.IsGUILocked = true;
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }

        private void FlashDownloadToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (this.IsGUILocked)
            {
                return;
            }
            try
            {
                this.IsGUILocked = true;
            }
            finally
            {
                this.IsGUILocked = false;
            }
        }
        #endregion

        #region Advanced Settings
        /// <summary>
        /// Writes fixed default sensitivity values as text into the four boxes whose enabled state
        /// LockUnlockButtons ties to the advanced-settings menu item.
        /// </summary>
        private void InitSensitivityParameter()
        {
            etbSelfTouchThresh.Text = "100";
            etbSelfScanTime.Text = "32";
            etbMutTouchThresh.Text = "250";
            etbMutScanTime.Text = "50";
        }

        /// <summary>
        /// Writes fixed default immunity values as text into their boxes.
        /// </summary>
        private void InitImmunityParameter()
        {
            etbSendKeyDelay.Text = "15";
            etbSendKeyDelayHighNoise.Text = "30";
            etbKeyDetectionDelay.Text = "40";
            etbKeyHistory.Text = "10";
            etbSelfTouchNoiseThreshLow.Text = "6";
            etbSelfTouchNoiseThreshHigh.Text = "9";
            etbSelfTouchNoiseThreshBlock.Text = "80";
        }

        #endregion

    }
    #endregion
}
