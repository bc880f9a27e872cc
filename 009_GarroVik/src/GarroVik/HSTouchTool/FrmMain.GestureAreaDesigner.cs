/*
 * Holds the main form's editor for up to three touch gesture areas, plus handset-type switching,
 * button key resets and a Ctrl+digit shortcut for picking a COM port. Gesture edits flow from the
 * text boxes through CheckGestureValidity and GetGesture into lstGestureAreaList. The list view
 * lvGestureAreaList is then rebuilt or patched from that list, with each item's Tag holding its
 * SGestureArea. CurrentGesture is the state these methods share: selecting an item loads it into
 * the fields and makes it current, Modify replaces it in the list, and clearing or removing resets
 * it to a fresh SGestureArea. Switching the LIN type radio buttons reinitialises the layout,
 * resets button keys and refills the button list view between SuspendLayout and ResumeLayout.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using GarroVik.Communication;
using GarroVik.Tools;
using GarroVik.UserControls;

namespace GarroVik.HSTouchTool
{
    public partial class FrmMain : clsDPIAwarenessForm, GarroVik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea.IForm
    {
        /// <summary>
        /// Reports whether any button in oButtonList carries a key that ReinitButtonsForNewLayout
        /// would reset: USER for HSCTOUCH and HSCTOUCH_TT_WRK, F1 to F4 for HSCTOUCH_UD_WRK, and no
        /// key for other types. The key set follows the passed type, while
        /// ReinitButtonsForNewLayout picks it from oButtonList.DeviceType. The loop stops at the
        /// first match, so one matching button is enough to return true.
        /// </summary>
        private bool CheckReinitButtonType(EnHSTouchType oEnHSTouchType)
        {
            bool bCountryButtonFound = false;

            switch (oEnHSTouchType)
            {
                case EnHSTouchType.HSCTOUCH:
                case EnHSTouchType.HSCTOUCH_TT_WRK:
                    foreach (var button in oButtonList.GetButtonsAsList())
                    {
                        if (button.Key == EnKey.USER)
                        {
                            bCountryButtonFound = true;
                        }
                        if (bCountryButtonFound)
                        {
                            break;
                        }
                    }
                    break;
                case EnHSTouchType.HSCTOUCH_UD_WRK:
                    foreach (var button in oButtonList.GetButtonsAsList())
                    {
                        var key = button.Key;
                        if (key == EnKey.F1 ||
                            key == EnKey.F2 ||
                            key == EnKey.F3 ||
                            key == EnKey.F4)
                        {
                            bCountryButtonFound = true;
                        }
                        if (bCountryButtonFound)
                        {
                            break;
                        }
                    }
                    break;
                default:
                    break;
            }
            return bCountryButtonFound;
        }

        /// <summary>
        /// Returns false for every type, so the three LIN radio button click handlers never reach
        /// their confirmation prompt and the switch always goes ahead.
        /// </summary>
        private bool CheckReinitButtonType_DMUI(EnDMUIHSTouchType oEnDMUIHSTouchType)
        {
            return false;

        }

        /// <summary>
        /// Sets the key of each button that is specific to oButtonList.DeviceType to EnKey.UNKNOWN,
        /// keeping the button itself, then redraws all buttons and clears the selection and the
        /// button designer. For types other than the three HSCTOUCH variants nothing matches, so
        /// only the redraw and the clearing run.
        /// </summary>
        private void ReinitButtonsForNewLayout()
        {
            List<SButton> lstButtonsToRemove = new List<SButton>();
            switch (oButtonList.DeviceType)
            {
                case EnHSTouchType.HSCTOUCH:
                case EnHSTouchType.HSCTOUCH_TT_WRK:
                    foreach (var button in oButtonList.GetButtonsAsList())
                    {
                        if (button.Key == EnKey.USER)
                        {
                            lstButtonsToRemove.Add(button);
                        }
                    }
                    break;
                case EnHSTouchType.HSCTOUCH_UD_WRK:
                    foreach (var button in oButtonList.GetButtonsAsList())
                    {
                        var key = button.Key;
                        if (key == EnKey.F1 ||
                            key == EnKey.F2 ||
                            key == EnKey.F3 ||
                            key == EnKey.F4)
                        {
                            lstButtonsToRemove.Add(button);
                        }
                    }
                    break;
                default:
                    break;
            }
            // Matches are collected first and changed in a second pass, so Modify never runs while
            // GetButtonsAsList is being enumerated.
            if (lstButtonsToRemove.Count > 0)
            {
                foreach (var button in lstButtonsToRemove)
                {
                    // The button is cloned and only the clone's key is changed; Modify receives
                    // both the old and the new object so the list can swap one for the other.
                    SButton clonedButton = (SButton)button.Clone();
                    clonedButton.Key = EnKey.UNKNOWN;
                    oButtonList.Modify(button, clonedButton);
                }
            }

            // Every button is passed to ModifyObjectPanel as both the old and the new value, which
            // refreshes its panel entry with the current data, including any keys just reset.
            foreach (var button in oButtonList.GetButtonsAsList())
            {
                ModifyObjectPanel(button, button);
            }
            UnSelectAllObjectsPanel();
            ClearButtonDesigner();
        }

        /// <summary>
        /// Runs the same steps as ReinitButtonsForNewLayout on oButtonList_DMUIC, but nothing fills
        /// the removal list, so no key changes and the method only redraws every button and clears
        /// the selection and the designer.
        /// </summary>
        private void ReinitButtonsForNewLayout_DMUIC()
        {
            List<SButton> lstButtonsToRemove = new List<SButton>();

            if (lstButtonsToRemove.Count > 0)
            {
                foreach (var button in lstButtonsToRemove)
                {
                    SButton clonedButton = (SButton)button.Clone();
                    clonedButton.Key = EnKey.UNKNOWN;
                    oButtonList_DMUIC.Modify(button, clonedButton);
                }
            }

            foreach (var button in oButtonList_DMUIC.GetButtonsAsList())
            {
                ModifyObjectPanel(button, button);
            }
            UnSelectAllObjectsPanel();
            ClearButtonDesigner();
        }

        /// <summary>
        /// Brings the window to the front, optionally making it topmost first. Windows restricts
        /// SetForegroundWindow for threads that do not own the current foreground window. When the
        /// foreground window belongs to another thread, the two threads' input is therefore
        /// attached around the call and detached straight after.
        /// </summary>
        private static void SetForegroundWindowEx(Form window, bool bTopMost)
        {
            var hWnd = window.Handle;
            // Both values are thread ids returned by GetWindowThreadProcessId; the process id
            // output is not requested.
            IntPtr foregroundWindow = GetWindowThreadProcessId(GetForegroundWindow(), IntPtr.Zero);
            IntPtr appThread = GetWindowThreadProcessId(hWnd, IntPtr.Zero);
            
            if (bTopMost)
            {
                window.TopMost = true;
            }

            if (foregroundWindow == appThread)
            {
                SetForegroundWindow(hWnd);
            }
            else
            {
                // Every attach here is paired with the detach after SetForegroundWindow, otherwise
                // the two threads would keep sharing input state.
                AttachThreadInput(appThread, foregroundWindow, true);
                SetForegroundWindow(hWnd);
                AttachThreadInput(appThread, foregroundWindow, false);
            }
        }

        /// <summary>
        /// Shows the gesture items as tiles; the sibling radio button switches back to a plain
        /// list.
        /// </summary>
        private void rbGestureAreaGroup_CheckedChanged(object sender, EventArgs e)
        {
            lvGestureAreaList.View = View.Tile;
        }

        private void rbGestureAreaList_CheckedChanged(object sender, EventArgs e)
        {
            lvGestureAreaList.View = View.List;
        }

        private void btnGestureAreaNew_Click(object sender, EventArgs e)
        {
            ClearGestureAreaDesigner();
        }

        private void btnGestureAreaAdd_Click(object sender, EventArgs e)
        {
            AddGestureToGestureAreaList();
        }

        private void btnGestureAreaModify_Click(object sender, EventArgs e)
        {
            ModifyGestureOfGestureAreaList();
        }

        /// <summary>
        /// A selection in the list view takes priority; without one, the gesture loaded in the
        /// editor is removed instead.
        /// </summary>
        private void btnGestureAreaRemove_Click(object sender, EventArgs e)
        {
            if (lvGestureAreaList.SelectedItems.Count > 0)
            {
                RemoveSelectedGestureFromGestureAreaList();
            }
            else if (CurrentGesture != null)
            {
                RemoveGestureFromGestureAreaList(CurrentGesture);
            }
        }

        private void btnGestureAreaClear_Click(object sender, EventArgs e)
        {
            // With the list emptied nothing can be selected, so Modify stays disabled until an
            // item is chosen again.
            ClearGestureAreaPanel();
            this.btnGestureAreaModify.Enabled = false;
        }

        #region Gestures/Areas

        /// <summary>
        /// The gesture loaded in the editor fields. Selection sets it to the item's Tag, Modify
        /// replaces it with the newly built gesture, and New, removal of the matching gesture or
        /// the designer clear reset it to an empty SGestureArea.
        /// </summary>
        private SGestureArea CurrentGesture { get; set; }

        /// <summary>
        /// Resets every editor field to 0 and starts a fresh current gesture that is not in the
        /// list. All-zero corners fail CheckGestureValidity, so the user must enter a larger area
        /// before Add succeeds.
        /// </summary>
        private void ClearGestureAreaDesigner()
        {
            this.etbGestureAreaTopLeftX1.Text = "0";
            this.etbGestureAreaTopLeftY1.Text = "0";
            this.etbGestureAreaBottomRightX2.Text = "0";
            this.etbGestureAreaBottomRightY2.Text = "0";
            this.etbGestureAreaHeight.Text = "0";
            this.etbGestureAreaWidth.Text = "0";
            this.etbGestureAreaMinimalNumberOfSamples.Text = "0";
            this.etbGestureAreaFinishTimeout10ms.Text = "0";
            this.etbGestureAreaRequiredTotalDistance.Text = "0";
            this.etbGestureAreaMaxChangeBetweenMeasurements.Text = "0";

            this.CurrentGesture = new SGestureArea();
            this.btnGestureAreaModify.Enabled = false;
        }

        /// <summary>
        /// The four corners and the four parameter fields must each parse as a byte (0..255);
        /// empty, negative or non-numeric text lands in the catch and yields false. Only the
        /// corners are checked for size.
        /// </summary>
        private bool CheckGestureValidity()
        {
            bool bReturn = true;
            try
            {
                var x1 = Convert.ToByte(this.etbGestureAreaTopLeftX1.Text);
                var y1 = Convert.ToByte(this.etbGestureAreaTopLeftY1.Text);
                var x2 = Convert.ToByte(this.etbGestureAreaBottomRightX2.Text);
                var y2 = Convert.ToByte(this.etbGestureAreaBottomRightY2.Text);
                Convert.ToByte(this.etbGestureAreaMinimalNumberOfSamples.Text);
                Convert.ToByte(this.etbGestureAreaFinishTimeout10ms.Text);
                Convert.ToByte(this.etbGestureAreaRequiredTotalDistance.Text);
                Convert.ToByte(this.etbGestureAreaMaxChangeBetweenMeasurements.Text);

                // Corner order does not matter because of Math.Abs, but each side must span at
                // least two units: X1 = 10 with X2 = 11 gives a difference of 1 and fails, while
                // X2 = 12 passes. The byte subtraction is done in int, so it never wraps.
                bReturn &= (Math.Abs(x2 - x1) > 1);
                bReturn &= (Math.Abs(y2 - y1) > 1);
            }
            catch (Exception)
            {
                bReturn = false;
            }
            return bReturn;
        }

        /// <summary>
        /// Builds a gesture from the editor fields. Convert.ToByte throws on text outside 0 to 255,
        /// so callers run CheckGestureValidity first. The constructor takes the four parameters
        /// before the corners.
        /// </summary>
        private SGestureArea GetGesture()
        {
            var x1 = Convert.ToByte(this.etbGestureAreaTopLeftX1.Text);
            var y1 = Convert.ToByte(this.etbGestureAreaTopLeftY1.Text);
            var x2 = Convert.ToByte(this.etbGestureAreaBottomRightX2.Text);
            var y2 = Convert.ToByte(this.etbGestureAreaBottomRightY2.Text);

            var MinimalNumOfSamples = Convert.ToByte(this.etbGestureAreaMinimalNumberOfSamples.Text);
            var FinishTimeoutInMs = Convert.ToByte(this.etbGestureAreaFinishTimeout10ms.Text);
            var RequiredTotalDistance = Convert.ToByte(this.etbGestureAreaRequiredTotalDistance.Text);
            var MaxChangeBetweenMeasurements = Convert.ToByte(this.etbGestureAreaMaxChangeBetweenMeasurements.Text);

            return new SGestureArea(MinimalNumOfSamples,
                                    FinishTimeoutInMs,
                                    RequiredTotalDistance,
                                    MaxChangeBetweenMeasurements,
                                    x1, y1, x2, y2);
        }

        /// <summary>
        /// Appends the edited gesture. It is refused when the fields fail CheckGestureValidity or
        /// three gestures already exist. On success the list view is rebuilt from the whole list
        /// and the editor is cleared for the next gesture.
        /// </summary>
        private void AddGestureToGestureAreaList()
        {
            if (this.lstGestureAreaList == null)
            {
                this.lstGestureAreaList = new List<SGestureArea>();
            }
            if (!CheckGestureValidity())
            {
                MessageBox.Show("Gesture was not added to the gesture area list.\r\n\r\nPlease reconsider gesture sizes and parameter and try again.",
                                "Gesture is not valid!",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
            }
            else
            {
                // The cap of three is checked before the gesture is built, so the add below keeps
                // the list within three entries.
                if (lstGestureAreaList.Count >= 3)
                {
                    MessageBox.Show("Gesture was not added to the gesture area list.\r\n\r\nMax number of gestures defined.",
                                    "Max number of gestures defined!",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Error);
                }
                else
                {
                    SGestureArea gesture = GetGesture();

                    this.lstGestureAreaList.Add(gesture);

                    if (this.lstGestureAreaList.Count <= 3)
                    {
                        // The view is rebuilt from the whole list rather than patched, then the
                        // editor is reset with a fresh current gesture.
                        FillGestureAreaListView();
                        ClearGestureAreaDesigner();
                    }
                    else
                    {
                        MessageBox.Show("Gesture was not added to the gesture area list.\r\n\r\nMax number of gestures defined.",
                                        "Max number of gestures defined!",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Error);

                        this.lstGestureAreaList.Remove(gesture);
                    }
                }
            }
        }

        /// <summary>
        /// Replaces the current gesture with one built from the fields. At the cap of three, only a
        /// gesture already in the list may be edited, because removing it first keeps the count at
        /// three; a fresh gesture from New would be a fourth.
        /// </summary>
        private void ModifyGestureOfGestureAreaList()
        {
            if (!CheckGestureValidity())
            {
                MessageBox.Show("Gesture was not added to the gesture list.\r\n\r\nPlease reconsider gesture sizes and parameter and try again.",
                                "Gesture is not valid!",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
            }
            else
            {
                if (lstGestureAreaList.Count >= 3 && !lstGestureAreaList.Contains(this.CurrentGesture))
                {
                    MessageBox.Show("Gesture was not added to the gesture area list.\r\n\r\nMax number of gestures defined.",
                                    "Max number of gestures defined!",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Error);
                }
                else
                {
                    // The old reference is kept so the list view item tagged with it can still be
                    // found after the list no longer holds it.
                    var currentGesture = this.CurrentGesture;

                    if (this.lstGestureAreaList.Contains(this.CurrentGesture))
                    {
                        this.lstGestureAreaList.Remove(this.CurrentGesture);
                    }

                    // The rebuilt gesture is appended at the end, so an edit moves the entry to
                    // the end of lstGestureAreaList and of the view. When the current gesture was
                    // not in the list, no view item carries its tag, and the new entry appears in
                    // the view only after the next full refill.
                    SGestureArea gesture = GetGesture();

                    this.lstGestureAreaList.Add(gesture);

                    FillGestureAreaListView(currentGesture, gesture);

                    // Making the new gesture current lets further Modify clicks keep replacing the
                    // same entry.
                    this.CurrentGesture = gesture;
                }
            }
        }

        /// <summary>
        /// Overload that replaces the current gesture in the list and patches the view item tagged
        /// oGesture, with no three-gesture check; invalid fields only show the error box.
        /// </summary>
        private void ModifyGestureOfGestureAreaList(SGestureArea oGesture)
        {
            if (CheckGestureValidity())
            {
                if (this.lstGestureAreaList.Contains(this.CurrentGesture))
                {
                    this.lstGestureAreaList.Remove(this.CurrentGesture);
                }

                SGestureArea gesture = GetGesture();

                this.lstGestureAreaList.Add(gesture);

                FillGestureAreaListView(oGesture, gesture);

                this.CurrentGesture = gesture;
            }
            else
            {
                MessageBox.Show("Gesture was not added to the gesture list.\r\n\r\nPlease reconsider gesture sizes and parameter and try again.",
                                "Gesture is not valid!",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Patches the list view in place: it finds the item whose Tag is oCurrentGesture, removes
        /// it and adds an item for oNewGesture at the end. Tag is typed object, so == compares by
        /// reference. Any exception is reported through ShowResults as a general error.
        /// </summary>
        private void FillGestureAreaListView(SGestureArea oCurrentGesture, SGestureArea oNewGesture)
        {
            try
            {
                if (this.lstGestureAreaList?.Count > 0)
                {
                    foreach (ListViewItem item in this.lvGestureAreaList.Items)
                    {
                        if (item.Tag == oCurrentGesture)
                        {
                            this.lvGestureAreaList.Items.Remove(item);
                            ListViewItem listGesture = new ListViewItem(oNewGesture.ToString())
                            {
                                Tag = oNewGesture
                            };
                            this.lvGestureAreaList.Items.Add(listGesture);
                            this.lvGestureAreaList.Invalidate(); // erneut zeichnen
                            this.lvGestureAreaList.Refresh(); // zeichnen forcieren
                            // Leaving the loop right after the remove is required, since
                            // continuing a foreach over Items after changing the collection would
                            // throw.
                            break;
                        }
                    }
                }
            }
            catch (Exception)
            {
                ShowResults("General Error", true);
            }
        }

        private void ClearGestureAreaListView()
        {
            this.lvGestureAreaList.Items.Clear();
        }

        /// <summary>
        /// Rebuilds the list view from lstGestureAreaList in list order, one item per gesture,
        /// storing the gesture in Tag so the selection and removal handlers can recover it. A null
        /// or empty list leaves the view empty.
        /// </summary>
        private void FillGestureAreaListView()
        {
            ClearGestureAreaListView();
            try
            {
                if (this.lstGestureAreaList?.Count > 0)
                {
                    foreach (SGestureArea gesture in this.lstGestureAreaList)
                    {
                        ListViewItem listGesture = new ListViewItem(gesture.ToString())
                        {
                            Tag = gesture
                        };
                        this.lvGestureAreaList.Items.Add(listGesture);
                    }
                }
            }
            catch (Exception)
            {
                ShowResults("General Error", true);
            }
        }

        /// <summary>
        /// Removes every selected gesture from the list and resets the editor state when one of
        /// them is the current gesture, then rebuilds the view once. The rebuild waits until after
        /// the loop because it clears Items, which would disturb the enumeration of SelectedItems.
        /// </summary>
        private void RemoveSelectedGestureFromGestureAreaList()
        {
            foreach (ListViewItem item in this.lvGestureAreaList.SelectedItems)
            {
                this.lstGestureAreaList.Remove((SGestureArea)item.Tag);

                // IsEqual decides the match here, while List.Remove above uses the default
                // equality of SGestureArea.
                if (this.CurrentGesture.IsEqual((SGestureArea)item.Tag))
                {
                    this.CurrentGesture = new SGestureArea();
                    this.btnGestureAreaModify.Enabled = false;
                }
            }

            FillGestureAreaListView();
        }

        /// <summary>
        /// Removes one gesture and rebuilds the view; when it matches the current gesture, the
        /// current gesture is reset and Modify is disabled.
        /// </summary>
        private void RemoveGestureFromGestureAreaList(SGestureArea oGesture)
        {
            this.lstGestureAreaList.Remove(oGesture);

            if (this.CurrentGesture.IsEqual(oGesture))
            {
                this.CurrentGesture = new SGestureArea();
                this.btnGestureAreaModify.Enabled = false;
            }

            FillGestureAreaListView();
        }

        /// <summary>
        /// Can be called from any thread. Off the UI thread the clear is marshalled with Invoke,
        /// which blocks until it is done; on the UI thread it runs directly. Exceptions from either
        /// path are swallowed.
        /// </summary>
        public void ClearGestureAreaPanelThreadSafe()
        {
            try
            {
                if (InvokeRequired)
                {
                    Invoke(new CallDelegate(this.ClearGestureAreaPanel));
                }
                else if (this != null)
                {
                    this.ClearGestureAreaPanel();
                }
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Clears both the list view and lstGestureAreaList; CurrentGesture and the editor fields
        /// keep their values.
        /// </summary>
        private void ClearGestureAreaPanel()
        {
            ClearGestureAreaListView();
            this.lstGestureAreaList.Clear();
        }

        /// <summary>
        /// Any selection change loads the selection just as activating the item would.
        /// </summary>
        private void lvGestureAreaList_SelectedIndexChanged(object sender, EventArgs e)
        {
            lvGestureAreaList_ItemActivate(sender, e);
        }

        /// <summary>
        /// Loads the first selected gesture into the editor fields, makes it current and enables
        /// Modify. A deselection leaves the fields, the current gesture and the Modify state
        /// untouched.
        /// </summary>
        private void lvGestureAreaList_ItemActivate(object sender, EventArgs e)
        {
            ListView listView = (ListView)sender;
            if (listView.SelectedItems.Count > 0 && listView.SelectedItems[0].Tag != null)
            {
                ListViewItem item = listView.SelectedItems[0];
                SGestureArea gesture = (SGestureArea)item.Tag;
                SetGestureArea(gesture);

                this.CurrentGesture = (SGestureArea)item.Tag;

                btnGestureAreaModify.Enabled = true;
            }
        }

        /// <summary>
        /// Writes the corners first, because the normalise calls read them to derive width and
        /// height and may swap corners so the top-left value is the smaller. The four parameters
        /// follow, then every field is repainted. Exceptions are rethrown to the caller.
        /// </summary>
        private void SetGestureArea(SGestureArea oGestureArea)
        {
            try
            {
                this.etbGestureAreaTopLeftX1.Text = oGestureArea.X1.ToString();
                this.etbGestureAreaTopLeftY1.Text = oGestureArea.Y1.ToString();
                this.etbGestureAreaBottomRightX2.Text = oGestureArea.X2.ToString();
                this.etbGestureAreaBottomRightY2.Text = oGestureArea.Y2.ToString();
                NormalizeGestureAreaXWidth();
                NormalizeGestureAreaYHeight();
                this.etbGestureAreaMinimalNumberOfSamples.Text = oGestureArea.MinimalNumOfSamples.ToString();
                this.etbGestureAreaFinishTimeout10ms.Text = oGestureArea.FinishTimeoutInMs.ToString();
                this.etbGestureAreaRequiredTotalDistance.Text = oGestureArea.RequiredTotalDistance.ToString();
                this.etbGestureAreaMaxChangeBetweenMeasurements.Text = oGestureArea.MaxChangeBetweenMeasurements.ToString();
                RefreshGestureArea();
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Swaps X1 and X2 in the fields when X1 is larger and writes width = |X2 - X1|, capped at
        /// iMaxDisplayPixel. Example: X1 = 50 and X2 = 20 become 20 and 50 with width 30. Text that
        /// fails to parse leaves every field unchanged.
        /// </summary>
        private void NormalizeGestureAreaXWidth()
        {
            try
            {
                int etbTopLeftX1 = Convert.ToInt32(etbGestureAreaTopLeftX1.Text);
                int etbBottomRightX2 = Convert.ToInt32(etbGestureAreaBottomRightX2.Text);

                if (etbTopLeftX1 > etbBottomRightX2)
                {
                    etbGestureAreaTopLeftX1.Text = etbBottomRightX2.ToString();
                    etbGestureAreaBottomRightX2.Text = etbTopLeftX1.ToString();
                }

                etbGestureAreaWidth.Text = Math.Min(Math.Abs(etbBottomRightX2 - etbTopLeftX1), iMaxDisplayPixel).ToString();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Derives X2 from X1 plus the width field, capped at iMaxDisplayPixel, then recomputes the
        /// width from the corners. Example: X1 = 10 and width 30 give X2 = 40, and the width stays
        /// 30. When X1 + width passes iMaxDisplayPixel, X2 is clamped and the recomputed width
        /// shrinks to match.
        /// </summary>
        private void NormalizeGestureAreaWidthX()
        {
            try
            {
                int etbTopLeftX1 = Convert.ToInt32(etbGestureAreaTopLeftX1.Text);
                int etbBottomRightX2 = Convert.ToInt32(etbGestureAreaBottomRightX2.Text);

                if (etbTopLeftX1 > etbBottomRightX2)
                {
                    etbGestureAreaTopLeftX1.Text = etbBottomRightX2.ToString();
                    etbGestureAreaBottomRightX2.Text = etbTopLeftX1.ToString();
                }
                int etbWidth = Convert.ToInt32(etbGestureAreaWidth.Text);

                // The sum uses the X1 value read before any swap above, not the text just written.
                etbGestureAreaBottomRightX2.Text = Math.Min((etbTopLeftX1 + etbWidth), iMaxDisplayPixel).ToString();

                NormalizeGestureAreaXWidth();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Vertical counterpart of NormalizeGestureAreaXWidth: it orders Y1 and Y2 in the fields
        /// and writes height = |Y2 - Y1|, capped at iMaxDisplayPixel; parse failures change
        /// nothing.
        /// </summary>
        private void NormalizeGestureAreaYHeight()
        {
            try
            {
                int etbGestureAreaTopLeftY1Value = Convert.ToInt32(etbGestureAreaTopLeftY1.Text);
                int etbGestureAreaBottomRightY2Value = Convert.ToInt32(etbGestureAreaBottomRightY2.Text);

                if (etbGestureAreaTopLeftY1Value > etbGestureAreaBottomRightY2Value)
                {
                    etbGestureAreaTopLeftY1.Text = etbGestureAreaBottomRightY2Value.ToString();
                    etbGestureAreaBottomRightY2.Text = etbGestureAreaTopLeftY1Value.ToString();
                }

                etbGestureAreaHeight.Text = Math.Min(Math.Abs(etbGestureAreaBottomRightY2Value - etbGestureAreaTopLeftY1Value), iMaxDisplayPixel).ToString();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Derives Y2 from Y1 plus the height field, capped at iMaxDisplayPixel, then recomputes
        /// the height from the corners so both fields agree.
        /// </summary>
        private void NormalizeGestureAreaHeightY()
        {
            try
            {
                int etbGestureAreaTopLeftY1Value = Convert.ToInt32(etbGestureAreaTopLeftY1.Text);
                int etbGestureAreaBottomRightY2Value = Convert.ToInt32(etbGestureAreaBottomRightY2.Text);

                if (etbGestureAreaTopLeftY1Value > etbGestureAreaBottomRightY2Value)
                {
                    etbGestureAreaTopLeftY1.Text = etbGestureAreaBottomRightY2Value.ToString();
                    etbGestureAreaBottomRightY2.Text = etbGestureAreaTopLeftY1Value.ToString();
                }

                int etbHeightValue = Convert.ToInt32(etbGestureAreaHeight.Text);

                etbGestureAreaBottomRightY2.Text = Math.Min((etbGestureAreaTopLeftY1Value + etbHeightValue), iMaxDisplayPixel).ToString();
                NormalizeGestureAreaYHeight();
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Forces an immediate repaint of every gesture field, so values set in code show without
        /// waiting for the message loop.
        /// </summary>
        private void RefreshGestureArea()
        {
            this.etbGestureAreaTopLeftX1.Refresh();
            this.etbGestureAreaTopLeftY1.Refresh();
            this.etbGestureAreaBottomRightX2.Refresh();
            this.etbGestureAreaBottomRightY2.Refresh();
            this.etbGestureAreaWidth.Refresh();
            this.etbGestureAreaHeight.Refresh();
            this.etbGestureAreaMinimalNumberOfSamples.Refresh();
            this.etbGestureAreaFinishTimeout10ms.Refresh();
            this.etbGestureAreaRequiredTotalDistance.Refresh();
            this.etbGestureAreaMaxChangeBetweenMeasurements.Refresh();
        }

        /// <summary>
        /// Checks exactly one of the three LIN type radio buttons and initialises the matching
        /// layout. An unknown type falls back to the standard layout and shows an error box.
        /// </summary>
        private void SetCheckStateLINRadioButtons(EnDMUIHSTouchType oEnHSTouchType)
        {
            switch (oEnHSTouchType)
            {
                case EnDMUIHSTouchType.STANDARD:
                    rbLINHSTypeStandard.Checked = true;
                    rbLINHSTypeAlvelia.Checked = false;
                    rbLINHSTypeEndurance.Checked = false;
                    InitHSTouchDMUIStandardLayout();
                    break;
                case EnDMUIHSTouchType.ALVELIA:
                    rbLINHSTypeStandard.Checked = false;
                    rbLINHSTypeAlvelia.Checked = true;
                    rbLINHSTypeEndurance.Checked = false;
                    InitHSTouchDMUIAlveliaLayout();
                    break;
                case EnDMUIHSTouchType.ENDURANCE:
                    rbLINHSTypeStandard.Checked = false;
                    rbLINHSTypeAlvelia.Checked = false;
                    rbLINHSTypeEndurance.Checked = true;
                    InitHSTouchDMUIEnduranceLayout();
                    break;
                default:
                    rbLINHSTypeStandard.Checked = true;
                    rbLINHSTypeAlvelia.Checked = false;
                    rbLINHSTypeEndurance.Checked = false;
                    InitHSTouchDMUIStandardLayout();
                    MessageBox.Show("ERROR: Handset type not defined. Software is probably outdated.", "Internal ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    break;
            }
        }

        /// <summary>
        /// Switches to the standard LIN type. A confirmation is asked only when the radio button
        /// was not already checked and CheckReinitButtonType_DMUI reports conflicting buttons, and
        /// Cancel aborts. Layout is suspended while the type, the button keys and the TOUCH_UI list
        /// view are rebuilt in that order, then resumed once at the end.
        /// </summary>
        private void RbLINHSTypeStandard_Click(object sender, EventArgs e)
        {
            var radioButton = (RadioButton)sender;
            bool bProceedWithRadioButtonChange = true;

            if (!radioButton.Checked &&
                CheckReinitButtonType_DMUI(EnDMUIHSTouchType.STANDARD) &&
                MessageBox.Show("Some buttons are invalid for this device type. OK to ignore warning!", "Do you want to switch?", MessageBoxButtons.OKCancel) == System.Windows.Forms.DialogResult.Cancel)
            {
                bProceedWithRadioButtonChange = false;
            }

            if (bProceedWithRadioButtonChange)
            {
                SuspendLayout();
                SetCheckStateLINRadioButtons(EnDMUIHSTouchType.STANDARD);
                ReinitButtonsForNewLayout_DMUIC();
                FillListView(EnDeviceFamily.TOUCH_UI);
                ResumeLayout();
            }
        }

        /// <summary>
        /// Same flow as RbLINHSTypeStandard_Click, for the Alvelia type.
        /// </summary>
        private void RbLINHSTypeAlvelia_Click(object sender, EventArgs e)
        {
            var radioButton = (RadioButton)sender;
            bool bProceedWithRadioButtonChange = true;

            if (!radioButton.Checked &&
                CheckReinitButtonType_DMUI(EnDMUIHSTouchType.ALVELIA) &&
                MessageBox.Show("Some buttons are invalid for this device type. OK to ignore warning!", "Do you want to switch?", MessageBoxButtons.OKCancel) == System.Windows.Forms.DialogResult.Cancel)
            {
                bProceedWithRadioButtonChange = false;
            }

            if (bProceedWithRadioButtonChange)
            {
                SuspendLayout();
                SetCheckStateLINRadioButtons(EnDMUIHSTouchType.ALVELIA);
                ReinitButtonsForNewLayout_DMUIC();
                FillListView(EnDeviceFamily.TOUCH_UI);
                ResumeLayout();
            }
        }

        /// <summary>
        /// Same flow as RbLINHSTypeStandard_Click, for the Endurance type.
        /// </summary>
        private void RbLINHSTypeEndurance_Click(object sender, EventArgs e)
        {
            var radioButton = (RadioButton)sender;
            bool bProceedWithRadioButtonChange = true;

            if (!radioButton.Checked &&
                CheckReinitButtonType_DMUI(EnDMUIHSTouchType.ENDURANCE) &&
                MessageBox.Show("Some buttons are invalid for this device type. OK to ignore warning!", "Do you want to switch?", MessageBoxButtons.OKCancel) == System.Windows.Forms.DialogResult.Cancel)
            {
                bProceedWithRadioButtonChange = false;
            }

            if (bProceedWithRadioButtonChange)
            {
                SuspendLayout();
                SetCheckStateLINRadioButtons(EnDMUIHSTouchType.ENDURANCE);
                ReinitButtonsForNewLayout_DMUIC();
                FillListView(EnDeviceFamily.TOUCH_UI);
                ResumeLayout();
            }
        }

        private void RbLINHSTypeStandard_CheckedChanged(object sender, EventArgs e)
        {
        }

        private void RbLINHSTypeAlvelia_CheckedChanged(object sender, EventArgs e)
        {
        }

        private void RbLINHSTypeEndurance_CheckedChanged(object sender, EventArgs e)
        {
        }

        #endregion Gestures/Areas

        /// <summary>
        /// Sets bCTRLModifierPressed when Control is the only modifier held; errors are ignored.
        /// </summary>
        private void FrmMain_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                string keyStr = new KeysConverter().ConvertToString(e.KeyCode);
                if (e.Modifiers == Keys.Control || e.Modifiers == Keys.ControlKey)
                {
                    bCTRLModifierPressed = true;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Collects a COM port shortcut. While Control is held, each released digit key appends its
        /// converter text to sPressedKeys. Releasing Control itself hands the collected string to
        /// SetCOMPortViaShortcut and resets both the flag and the buffer.
        /// </summary>
        private void FrmMain_KeyUp(object sender, KeyEventArgs e)
        {
            string keyStr = new KeysConverter().ConvertToString(e.KeyCode);

            try
            {
                if (e.KeyCode == Keys.Control ||
                    e.KeyCode == Keys.ControlKey)
                {
                    SetCOMPortViaShortcut(sPressedKeys);
                    bCTRLModifierPressed = false;
                    sPressedKeys = "";
                }
                else if (e.Modifiers == Keys.Control ||
                         e.Modifiers == Keys.ControlKey)
                {
                    // Only the top-row digit keys D0 to D9 count; other keys pressed with Control
                    // are ignored.
                    if (e.KeyCode >= Keys.D0 && e.KeyCode <= Keys.D9)
                    {
                        sPressedKeys += keyStr;
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Looks up the typed digits in dictPortShortcuts and, on a match, raises EvtCOMPortChange
        /// with the mapped value. BeginInvoke queues the call on the UI message loop, so it runs
        /// after the key handler has returned. A missing key or a null dictionary does nothing.
        /// </summary>
        protected void SetCOMPortViaShortcut(string shortcut)
        {
            if (dictPortShortcuts != null &&
                dictPortShortcuts.ContainsKey(shortcut))
            {
                Action executeCOMSelect = () =>
                {
                    EvtCOMPortChange(dictPortShortcuts[shortcut], new EventArgs());
                };

                this.BeginInvoke(new MethodInvoker(() => executeCOMSelect()));
            }
        }

        private void etbWidth_TextChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// When disposing is true, disposes the designer's component container, then lets the base
        /// class release the rest of the form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
