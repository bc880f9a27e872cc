using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using GarroVik.HSTouchTool;

namespace GarroVik.HSTouchTool {
    public partial class FrmMain : UserControls.clsDPIAwarenessForm, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.IForm {
        #region GUI designer action listeners

        /// <summary>
        /// Initialize the list view which contains all the buttons.
        /// </summary>
        private void InitListView () {
            lvButtonList.MultiSelect = false;
            lvButtonList.Activation = ItemActivation.Standard;
            lvButtonList.Clear ();

            lvButtonList.Groups.Clear ();

            lvButtonList.StateImageList = new ImageList ();
            lvButtonList.StateImageList.Images.Clear ();

            lvButtonList.LargeImageList = new ImageList ();
            lvButtonList.LargeImageList.Images.Clear ();

            lvButtonList.SmallImageList = new ImageList ();
            lvButtonList.SmallImageList.Images.Clear ();

            // The sorter is set before any item is added, so every later Items.Add is placed in
            // ascending button order.
            lvButtonList.ListViewItemSorter = new ButtonComparer (SortOrder.Ascending);

            dicImages = new Dictionary<EnKey, Image> ();

            dicListViewGroups = new Dictionary<EnKey, ListViewGroup> ();
            
            // add all images matching the enKeys to GUI. The name of the image must match the enum name
            foreach (object i_enKey in Enum.GetValues (typeof (EnKey))) {
                // The image is looked up by the enum name, so every EnKey value needs an image of
                // the same name. The dictionary Add throws on a duplicate key, so this method may
                // only run once per dictionary instance.
                dicImages.Add ((EnKey) i_enKey, GetImage ((EnKey) i_enKey));
                lvButtonList.StateImageList.Images.Add (dicImages[(EnKey) i_enKey]);
                lvButtonList.LargeImageList.Images.Add (dicImages[(EnKey) i_enKey]);
                lvButtonList.SmallImageList.Images.Add (dicImages[(EnKey) i_enKey]);

                // Each key gets its own group, named after the enum member, and FillListView looks
                // these groups up by key.
                dicListViewGroups.Add ((EnKey) i_enKey, new ListViewGroup (Enum.GetName (typeof (EnKey), i_enKey)));
                lvButtonList.Groups.Add (dicListViewGroups[(EnKey) i_enKey]);
            }

            lvButtonList.View = View.Tile;
        }

        /// <summary>
        /// Clears the list view which contains all buttons of the current button list.
        /// </summary>
        public void ClearListViewThreadSafe () {
            // Exceptions from a closed or disposed form are swallowed here, so a clear requested
            // from another thread never brings down the caller.
            try {
                if (this.InvokeRequired) {
                    this.Invoke (new CallDelegate (ClearListView));
                    return;
                } else if (this != null) {
                    ClearListView ();
                }
            } catch (Exception) {
                // ignored
            }
        }

        /// <summary>
        /// Clears the list view which contains all buttons of the current button list.
        /// </summary>
        private void ClearListView () {
            lvButtonList.Items.Clear ();
        }

        /// <summary>
        /// Fills the list view with the information of the given button.
        /// </summary>
        /// <param name="oCurrentButton">the button which shall be updated</param>
        /// <param name="oNewButton">the new information/representation of the button</param>
        private void FillListView (SButton oCurrentButton, SButton oNewButton) {
            try {
                // With no buttons there is nothing to replace, and the list view stays unchanged.
                if (!ButtonList.HasButtonElements) {
                    return;
                }
                
                // The item is found by reference to the old button in its Tag. If no item holds
                // that button, nothing is added either.
                foreach (ListViewItem itm_CurrentListItem in lvButtonList.Items) {
                    if (itm_CurrentListItem.Tag != oCurrentButton) continue;
                    // Removing while enumerating is only allowed because the loop breaks right
                    // after the change. Going on with the loop would throw an invalid-operation
                    // exception.
                    lvButtonList.Items.Remove (itm_CurrentListItem);

                    ListViewItem itm_NextListItem = new ListViewItem (oNewButton.ToString (), (byte) oNewButton.Key, dicListViewGroups[oNewButton.Key]) {
                        Tag = oNewButton
                    };
                    lvButtonList.Items.Add (itm_NextListItem);

                    lvButtonList.Invalidate ();
                    lvButtonList.Refresh ();

                    break;
                }
            } catch (Exception) {
                ShowResults ("General Error", true);
            }
        }

        /// <summary>
        /// Fills the list view with actual information from the internal button list.
        /// </summary>
        private void FillListView (EnDeviceFamily deviceType) {
            // The TOUCH_UI family keeps its own button list, so the list view shows whichever list
            // belongs to the family asked for.
            SButtonImageAbstract oSelectedButtonList = ButtonList;
            if (deviceType == EnDeviceFamily.TOUCH_UI) {
                oSelectedButtonList = oButtonList_DMUIC;
            }
            
            ClearListView ();

            try {
                if (oSelectedButtonList.HasButtonElements) {
                    foreach (KeyValuePair<EnKey, List<SButton>> i_keyValuePair in oSelectedButtonList.ButtonDictionary) {
                        foreach (SButton i_SButton in i_keyValuePair.Value) {
                            // Buttons loaded from a file may come without a drawing object, so one
                            // is attached before the item is shown.
                            if (i_SButton.Tag == null) {
                                SetObjectButtonTag (i_SButton);
                            }

                            ListViewItem itm_Item = new ListViewItem (i_SButton.ToString (), (byte) i_SButton.Key, dicListViewGroups[i_SButton.Key]) {
                                Tag = i_SButton
                            };
                            lvButtonList.Items.Add (itm_Item);
                        }
                    }

                    // The key lock, sleep and indicator settings exist only for the TOUCH family,
                    // so they are copied back to the controls only in that case.
                    if (deviceType == EnDeviceFamily.TOUCH) {
                        // Write General HS-Touch Parameters
                        if (oButtonList.KeyLock) {
                            rbKeyLockEnabled.Checked = true;
                        } else {
                            rbKeyLockDisabled.Checked = true;
                        }

                        cbAutoSleep10Min.Checked = oButtonList.SleepAfter10Min;
                        cbDecimalPointEEPROMWritingIndicator.Checked = oButtonList.DecimalPointEEPROMWritingIndicator;
                    }
                    
                    // The drawing panel is only redrawn when the list has buttons. An empty list
                    // leaves the panel as it was.
                    FillPanel ();
                }
            } catch (Exception) {
                ShowResults ("General Error", true);
            }
        }
        
        /// <summary>
        /// Reacts on the the radio button "KeyLock Disable" 
        /// </summary>
        /// <param name="sender">the action fires</param>
        /// <param name="e">the fired event</param>
        private void RbKeyLockDisabled_CheckedChanged (object sender, EventArgs e) {
        }
        /// <summary>
        /// Reacts on the radio button "KeyLock Enable"
        /// Sets the KeyLock bit in the button list to true
        /// </summary>
        /// <param name="sender">the action fires</param>
        /// <param name="e">the fired event</param>
        private void RbKeyLockEnabled_CheckedChanged (object sender, EventArgs e) {
            // Only the Enabled radio button writes KeyLock. Checking Disabled unchecks Enabled,
            // which fires this handler with false.
            oButtonList.KeyLock = (sender as RadioButton).Checked;
        }
       
        /// <summary>
        /// Reacts on the checkbox "10 Minutes Sleep Mode"
        /// Sets the sleep mode bit in the button list to true or false
        /// </summary>
        /// <param name="sender">the action fires</param>
        /// <param name="e">the fired event</param>
        private void CbAutoSleep10Min_CheckedChanged (object sender, EventArgs e) {
            oButtonList.SleepAfter10Min = (sender as CheckBox).Checked;
        }
        
        /// <summary>
        /// Reacts on the checkbox "Decimal Point EEPROM Writing Indicator"
        /// Sets the indicator bit in the button list to true or false
        /// </summary>
        /// <param name="sender">the action fires</param>
        /// <param name="e">the fired event</param>
        private void CbDecimalPointEEPROMWritingIndicator_CheckedChanged (object sender, EventArgs e) {
            oButtonList.DecimalPointEEPROMWritingIndicator = (sender as CheckBox).Checked;
        }

        /// <summary>
        /// Reacts on the selection in the ListView with all added buttons.
        /// Preselects the settings for the selected button and provides this information in the button designer panel.
        /// </summary>
        /// <param name="sender">the list view event handler</param>
        /// <param name="e">the fired event</param>
        private void LvButtonList_SelectedIndexChanged (object sender, EventArgs e) {
            // Selection and activation share one handler, so a single click already loads the
            // button into the designer.
            this.LvButtonList_ItemActivate (sender, e);
        }

        /// <summary>
        /// Reacts on hovering over an item of the list view.
        /// </summary>
        /// <param name="sender">the list view event handler</param>
        /// <param name="e">the fired event</param>
        private void LvButtonList_ItemMouseHover (object sender, ListViewItemMouseHoverEventArgs e) {
            ListView lvTmp = (ListView) sender;
        }

        /// <summary>
        /// Reacts on the selection in the ListView with all added buttons.
        /// Preselects the settings for the selected button and provides this information in the button designer panel.
        /// </summary>
        /// <param name="sender">the list view event handler</param>
        /// <param name="e">the fired event</param>
        private void LvButtonList_ItemActivate (object sender, EventArgs e) {
            ListView lvTmp = (ListView) sender;
            // Deselecting also raises SelectedIndexChanged. With nothing selected the designer
            // keeps its current button.
            if (lvTmp.SelectedItems.Count <= 0 || lvTmp.SelectedItems[0].Tag == null) {
                return;
            }

            ListViewItem itm_SelectedItem = lvTmp.SelectedItems[0];

            SButton local_oButton = (SButton) itm_SelectedItem.Tag;

            // The designer fields are filled before CurrentButton changes, so any field-change
            // handlers still see the previous button.
            SetButtonKey (local_oButton);

            CurrentButton = (SButton) itm_SelectedItem.Tag;
            
            // The panel is only selected when the Tag holds a drawing object. Other Tag types are
            // ignored.
            if (local_oButton.Tag != null && local_oButton.Tag.GetType ().IsSubclassOf (typeof (UserControls.EnhancedDrawingArea.clsDrawObject))) {
                SelectObjectPanel ((UserControls.EnhancedDrawingArea.clsDrawObject) local_oButton.Tag);
            }

            btnModify.Enabled = true;
        }

        /// <summary>
        /// Reacts on the radio button "Tiled"
        /// Visualizes the buttons in tiles in the list view
        /// </summary>
        /// <param name="sender">the action fires</param>
        /// <param name="e">the fired event</param>
        private void RbGroup_CheckedChanged (object sender, EventArgs e) {
            lvButtonList.View = View.Tile;
        }

        /// <summary>
        /// Reacts on the radio button "Line"
        /// Visualizes the buttons in lines in the list view
        /// </summary>
        /// <param name="sender">the action fires</param>
        /// <param name="e">the fired event</param>
        private void RbList_CheckedChanged (object sender, EventArgs e) {
            lvButtonList.View = View.List;
        }

        /// <summary>
        /// New button
        /// </summary>
        /// <param name="sender">the action fires</param>
        /// <param name="e">the fired event</param>
        private void BtnNew_Click (object sender, EventArgs e) {
            ClearButtonDesigner ();
            RemoveObjectUnderModification ();
        }

        /// <summary>
        /// Adds a button to the internal button list
        /// </summary>
        /// <param name="sender">the action fires</param>
        /// <param name="e">the fired event</param>
        private void BtnAdd_Click (object sender, EventArgs e) {
            AddButtonToButtonList ();
        }

        /// <summary>
        /// Adds the button to the button list according to the information (used shares, used area, topleft & bottom right of the button) given in the ButtonDesignerPanel.
        /// </summary>
        private void AddButtonToButtonList () {
            // TOUCH devices are limited by C_CRITICAL_NUMBER_OF_BUTTONS and TOUCH_UI devices by 16
            // buttons.
            int local_iMaxButtonCount = C_CRITICAL_NUMBER_OF_BUTTONS;
            
            EnDeviceFamily enDevicefamily = GetCurrentGUIState();
            SButtonImageAbstract selectedButtonList = oButtonList;
            if (enDevicefamily == EnDeviceFamily.TOUCH_UI) {
                selectedButtonList = oButtonList_DMUIC;
                local_iMaxButtonCount = 16;
            }

            // check button validity
            if (!CheckButtonValidity ()) {
                MessageBox.Show ("Button was not added to the button list." + "\r\n\r\nPlease reconsider button sizes and button type and try again.", "Button is not valid!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }

            // verify maximum number of buttons constraint
            if (CheckMaxCountLimit () == false) {
                MessageBox.Show ("Button was not added to the button list.\r\n\r\nMax number of buttons defined.", "Max number of buttons defined!", MessageBoxButtons.OK, MessageBoxIcon.Hand);

                return;
            }

            // Once the list reaches the limit, only TOUCH devices may add more buttons, and only
            // while the parameter byte size check passes.
            if (selectedButtonList.GetButtonElementsCount() >= local_iMaxButtonCount) {
                if (enDevicefamily != EnDeviceFamily.TOUCH || CheckCriticalMaxCountLimit () == false) {
                    MessageBox.Show ("Button was not added to the button list.\r\n\r\nMax number of buttons defined.", "Max number of buttons defined!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }
            }

            // add button to button list
            SButton local_oButton = SetObjectButtonTag (GetButton ());
            // The size check is run again after adding, because only the new stream length shows
            // whether the button fits. If it does not, the add is undone.
            selectedButtonList.Add (local_oButton);

            if (selectedButtonList.GetButtonElementsCount() >= local_iMaxButtonCount) {
                if (enDevicefamily == EnDeviceFamily.TOUCH) {
                    if (CheckCriticalMaxCountLimit () == false) {
                        MessageBox.Show ("Button was not added to the button list.\r\n\r\nMax number of buttons defined.", "Max number of buttons defined!", MessageBoxButtons.OK, MessageBoxIcon.Hand);

                        // revert button to button list
                        selectedButtonList.Remove (local_oButton);
                        return;
                    }
                }
            }

            // draw button panel
            DrawObjectPanel (local_oButton);

            // reload listview
            FillListView (enDevicefamily);

            // clear button designer
            ClearButtonDesigner ();

            // Designer and list view are reset only after a successful add. A rejected button
            // stays in the designer for correction.
            RemoveObjectUnderModification ();
        }

        // clears the button designer panel
        private void ClearButtonDesigner () {
            // Setting the selector to UNKNOWN makes CheckButtonValidity fail until the user picks
            // a key.
            cmbFunctionSelector.SelectedItem = EnKey.UNKNOWN;
            etbTopLeftX1.Text = "0";
            etbTopLeftY1.Text = "0";
            etbBottomRightX2.Text = "0";
            etbBottomRightY2.Text = "0";
            etbHeight.Text = "0";
            etbWidth.Text = "0";

            // A fresh SButton rather than null, so later IsEqual calls on CurrentButton do not hit
            // a null reference.
            CurrentButton = new SButton ();
            btnModify.Enabled = false;
        }

        /// <summary>
        /// Modify Button
        /// </summary>
        /// <param name="sender">the action fires</param>
        /// <param name="e">the fired event</param>
        private void BtnModify_Click (object sender, EventArgs e) {
            ModifyButtonOfButtonList ();
        }

        /// <summary>
        /// Modifies the button matching to the given parameter in the internal button list
        /// </summary>
        private void ModifyButtonOfButtonList (SButton oButton) {
            EnDeviceFamily enDevicefamily = GetCurrentGUIState();
            SButtonImageAbstract selectedButtonList = oButtonList;
            if (enDevicefamily == EnDeviceFamily.TOUCH_UI) {
                selectedButtonList = oButtonList_DMUIC;
            }

            if (CheckButtonValidity ()) {
                // The old entry is removed before the changed button is added, so the list never
                // holds both.
                if (selectedButtonList.Contains (CurrentButton)) {
                    selectedButtonList.Remove (CurrentButton);
                }

                // The drawing object of the old button is changed to match the new one and passed
                // back on it.
                SButton local_oButton = ModifyObjectPanel (oButton, GetButton ());

                selectedButtonList.Add (local_oButton);

                // reload listview
                FillListView (oButton, local_oButton);

                // update current button object
                CurrentButton = local_oButton;
                SelectObjectPanel ((UserControls.EnhancedDrawingArea.clsDrawObject) CurrentButton.Tag);
            } else {
                MessageBox.Show ("Button was not added to the button list." + "\r\n\r\nPlease reconsider button sizes and button type and try again.", "Button is not valid!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }

        /// <summary>
        /// Modifies a button of the button list according to the information (used shares, used area, topleft & bottom right of the button) given in the ButtonDesignerPanel.
        /// </summary>
        private void ModifyButtonOfButtonList () {
            int local_iMaxButtonCount = C_CRITICAL_NUMBER_OF_BUTTONS;
            
            EnDeviceFamily enDevicefamily = GetCurrentGUIState();
            SButtonImageAbstract selectedButtonList = oButtonList;
            if (enDevicefamily == EnDeviceFamily.TOUCH_UI) {
                selectedButtonList = oButtonList_DMUIC;
                local_iMaxButtonCount = 16;
            }
            
            // check button validity
            if (!CheckButtonValidity ()) {
                MessageBox.Show ("Button was not added to the button list." + "\r\n\r\nPlease reconsider button sizes and button type and try again.", "Button is not valid!", MessageBoxButtons.OK, MessageBoxIcon.Hand);

                return;
            }

            // verify maximum number of buttons constraint
            if (CheckMaxCountLimit () == false) {
                MessageBox.Show ("Button was not added to the button list.\r\n\r\nMax number of buttons defined.", "Max number of buttons defined!", MessageBoxButtons.OK, MessageBoxIcon.Hand);

                return;
            }

            if (selectedButtonList.GetButtonElementsCount() >= local_iMaxButtonCount) {
                if (enDevicefamily == EnDeviceFamily.TOUCH) {
                    if (CheckCriticalMaxCountLimit () == false) {
                        MessageBox.Show ("Button was not added to the button list.\r\n\r\nMax number of buttons defined.", "Max number of buttons defined!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        return;
                    }
                }
            }

            // The old button is kept so it can be put back if the changed button breaks the size
            // limit.
            SButton oOldButton = CurrentButton;
            
            if (selectedButtonList.Contains (CurrentButton)) {
                selectedButtonList.Remove (CurrentButton);
            }

            // The changed button is a new object with a new drawing object. The old drawing object
            // is replaced when the panel is drawn.
            SButton local_oButton = SetObjectButtonTag (GetButton ());
            selectedButtonList.Add (local_oButton);

            if (selectedButtonList.GetButtonElementsCount() >= local_iMaxButtonCount) {
                if (enDevicefamily == EnDeviceFamily.TOUCH) {
                    if (CheckCriticalMaxCountLimit () == false) {
                        MessageBox.Show ("Button was not added to the button list.\r\n\r\nMax number of buttons defined.", "Max number of buttons defined!", MessageBoxButtons.OK, MessageBoxIcon.Hand);

                        // revert button to button list
                        selectedButtonList.Remove (local_oButton);
                        selectedButtonList.Add (oOldButton);

                        return;
                    }
                }
            }

            // modify object panel
            DrawObjectPanel (local_oButton);
            
            // reload listview
            FillListView (enDevicefamily);

            // update current button object
            CurrentButton = local_oButton;
            SelectObjectPanel ((UserControls.EnhancedDrawingArea.clsDrawObject) CurrentButton.Tag);

        }

        /// <summary>
        /// Get the current button information according to the selections made in the button designer panel and returns a new SBUtton object.
        /// </summary>
        /// <returns>A new SButton object matching the information/the settings provided by the user inside the button designer panel.</returns>
        private SButton GetButton () {
            // Convert.ToByte throws on text outside 0 to 255, so this should only be called after
            // CheckButtonValidity has passed.
            EnKey enKey_temp = (EnKey) cmbFunctionSelector.SelectedItem;
            byte byFrom_X_temp = Convert.ToByte (etbTopLeftX1.Text);
            byte byFrom_Y_temp = Convert.ToByte (etbTopLeftY1.Text);
            byte byTo_X_temp = Convert.ToByte (etbBottomRightX2.Text);
            byte byTo_Y_temp = Convert.ToByte (etbBottomRightY2.Text);

            SButton local_Button = new SButton (enKey_temp, byFrom_X_temp, byFrom_Y_temp, byTo_X_temp, byTo_Y_temp);

            return local_Button;
        }

        /// <summary>
        /// Checks the button validity according to the information (used shares, used area, topleft & bottom right of the button) given in the ButtonDesignerPanel.
        /// </summary>
        /// <returns>return true if button is valid</returns>
        private bool CheckButtonValidity () {
            bool bRetVal = true;

            try {
                byte byFrom_X_temp = Convert.ToByte (etbTopLeftX1.Text);
                byte byFrom_Y_temp = Convert.ToByte (etbTopLeftY1.Text);
                byte byTo_X_temp = Convert.ToByte (etbBottomRightX2.Text);
                byte byTo_Y_temp = Convert.ToByte (etbBottomRightY2.Text);

                // Text that is not a number, or outside 0 to 255, throws in the conversion above
                // and is reported as invalid.
                bRetVal &= ((EnKey) cmbFunctionSelector.SelectedItem) != EnKey.UNKNOWN;
                // The key's byte value must not go over C_CRITICAL_NUMBER_OF_BUTTONS. The check
                // against zero is always true for a byte.
                bRetVal &= ((byte) ((EnKey) cmbFunctionSelector.SelectedItem)) <= C_CRITICAL_NUMBER_OF_BUTTONS && ((byte) ((EnKey) cmbFunctionSelector.SelectedItem)) >= 0;

                // Width and height must each be at least 2, for example X from 10 to 12 passes and
                // 10 to 11 fails. The order of the corners does not matter.
                bRetVal &= Math.Abs (byTo_X_temp - byFrom_X_temp) > 1;
                bRetVal &= Math.Abs (byTo_Y_temp - byFrom_Y_temp) > 1;
            } catch (Exception) {
                bRetVal = false;
            }

            return bRetVal;
        }

        /// <summary>
        /// Checks if the maximum number of buttons is nor exceeded
        /// </summary>
        /// <returns>returns true if the button is allowed, false if the maximum number of keys is exceeded</returns>
        private bool CheckMaxCountLimit() {
            // Counts only oButtonList, with C_MAX_NUMBER_OF_BUTTONS as an exclusive upper limit.
            return oButtonList.GetButtonElementsCount() < C_MAX_NUMBER_OF_BUTTONS;
        }

        /// <summary>
        /// Checks if the critical button count is not exceeded
        /// </summary>
        /// <returns>True if there is enough space left 
        /// else False</returns>
        private bool CheckCriticalMaxCountLimit() {
            // Do not add more parameters if the parameter size gets bigger than 88. 
            // In this case there is not enough space for sensitivity parameters, etc...
            return oButtonList.GetByteStream().Length <= SButtonImage.C_MAX_IMAGE_SIZE;
        }

        /// <summary>
        /// Checks the parameter bounderies of the Sensitivity TextBoxes
        /// </summary>
        public bool CheckSensitivityParameterThreadSafe() {
            try {
                if (InvokeRequired) {
                    // Called from other threads, the check runs on the UI thread because it reads
                    // text box contents.
                    return (bool) this.Invoke(new Func<bool>(this.CheckSensitivityParameter));
                }
                if (this != null) {
                    return CheckSensitivityParameter();
                }
            } catch (Exception) {
            }
            // If the form cannot be reached, the check reports success rather than blocking the
            // caller.
            return true;
        }

        /// <summary>
        /// Checks the parameter bounderies of the Sensitivity TextBoxes
        /// </summary>
        /// <returns>True if everything is ok. If a value exceeds a boundary False gets returned</returns>
        private bool CheckSensitivityParameter() {
            try {
                // Self-Capacitance paramter
                if (int.Parse(etbSelfTouchThresh.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) > etbSelfTouchThresh._MaxValue
                    || (int.Parse(etbSelfTouchThresh.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbSelfTouchThresh._MinValue)) {
                    return false;
                }

                if (int.Parse(etbSelfScanTime.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) > etbSelfScanTime._MaxValue
                    || (int.Parse(etbSelfScanTime.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbSelfScanTime._MinValue)) {
                    return false;
                }

                // Mutual-Capacitance paramter
                if (int.Parse(etbMutTouchThresh.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) > etbMutTouchThresh._MaxValue
                    || (int.Parse(etbMutTouchThresh.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbMutTouchThresh._MinValue)) {
                    return false;
                }

                if (int.Parse(etbMutScanTime.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) > etbMutScanTime._MaxValue
                    || (int.Parse(etbMutScanTime.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbMutScanTime._MinValue)) {
                    return false;
                }

            } catch (Exception) {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Checks the parameter bounderies of the Immunity TextBoxes
        /// </summary>
        public bool CheckImmunityParameterThreadSafe() {
            try {
                if (InvokeRequired) {
                    return (bool) this.Invoke(new Func<bool>(this.CheckImmunityParameter));
                }
                if (this != null) {
                    return CheckImmunityParameter();
                }
            } catch (Exception) {
            }
            return true;
        }

        /// <summary>
        ///  Checks the parameter bounderies of the Immunity TextBoxes
        /// </summary>
        /// <returns>True if everything is ok. If a value exceeds a boundary False gets returned</returns>
        private bool CheckImmunityParameter() {
            try {
                // Communication Setting
                if (int.Parse(etbSendKeyDelay.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) > etbSendKeyDelay._MaxValue
                    || (int.Parse(etbSendKeyDelay.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbSendKeyDelay._MinValue)) {
                    return false;
                }

                if (int.Parse(etbSendKeyDelayHighNoise.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) > etbSendKeyDelayHighNoise._MaxValue
                    || (int.Parse(etbSendKeyDelayHighNoise.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbSendKeyDelayHighNoise._MinValue)) {
                    return false;
                }

                if (int.Parse(etbKeyDetectionDelay.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) > etbKeyDetectionDelay._MaxValue
                    || (int.Parse(etbKeyDetectionDelay.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbKeyDetectionDelay._MinValue)) {
                    return false;
                }

                if (int.Parse(etbKeyHistory.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) > etbKeyHistory._MaxValue
                    || (int.Parse(etbKeyHistory.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbKeyHistory._MinValue)) {
                    return false;
                }

                // Touch Detection Thresholds
                if (int.Parse(etbSelfTouchNoiseThreshLow.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) > etbSelfTouchNoiseThreshLow._MaxValue
                    || (int.Parse(etbSelfTouchNoiseThreshLow.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbSelfTouchNoiseThreshLow._MinValue)) {
                    return false;
                }

                if (int.Parse(etbSelfTouchNoiseThreshHigh.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) > etbSelfTouchNoiseThreshHigh._MaxValue
                    || (int.Parse(etbSelfTouchNoiseThreshHigh.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbSelfTouchNoiseThreshHigh._MinValue)) {
                    return false;
                }

            } catch (Exception) {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Checks the parameter bounderies of the General TextBoxes
        /// </summary>
        public bool CheckMinTimeoutsThreadSafe() {
            try {
                if (InvokeRequired) {
                    return (bool) this.Invoke(new Func<bool>(this.CheckMinTimeouts));
                }
                if (this != null) {
                    return CheckMinTimeouts();
                }
            } catch (Exception) {
            }
            return true;
        }

        /// <summary>
        ///  Checks the minimum bounderies of the timeout TextBoxes
        /// </summary>
        /// <returns>True if everything is ok. If a value exceeds a boundary False gets returned</returns>
        private bool CheckMinTimeouts() {
            try {
                // Min Activtiy UART/LIN TX/RX
                if (int.Parse(etbActivityTimeoutUART_LIN_COMM.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbActivityTimeoutUART_LIN_COMM._MinValue) {
                    return false;
                }

                // Wakeup Timer LIN
                if (int.Parse(etbActivityTimeoutAWAKEN_LIN.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbActivityTimeoutAWAKEN_LIN._MinValue) {
                    return false;
                }

                // Wakeup Timer UART
                if (int.Parse(etbActivityTimeoutAWAKEN_UART.Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")) < etbActivityTimeoutAWAKEN_UART._MinValue) {
                    return false;
                }

            } catch (Exception) {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Reacts on the remove button
        /// Removes the selected button form the button list and removes the corresponding ListViewItems from the list view
        /// </summary>
        /// <param name="sender">the action fires</param>
        /// <param name="e">the fired event</param>
        private void BtnRemove_Click (object sender, EventArgs e) {
            // check if anything is selected in the list view
            if (lvButtonList.SelectedItems.Count > 0) {
                RemoveSelectedButtonsFromButtonList();
            } else if (CurrentButton != null) {
                // At this point, it means that the button is not yet in the ButtonList, but is selected it the buttoneditor.
                RemoveButtonFromButtonList(CurrentButton);
                FillPanel();
            }
        }

        /// <summary>
        /// Remove all the selected buttons from the button list
        /// </summary>
        private void RemoveSelectedButtonsFromButtonList() {
            EnDeviceFamily enDevicefamily = GetCurrentGUIState();
            SButtonImageAbstract selectedButtonList = oButtonList;
            if (enDevicefamily == EnDeviceFamily.TOUCH_UI) {
                selectedButtonList = oButtonList_DMUIC;
            }

            // SelectedItems is not changed while looping, because the list view is only refilled
            // after the loop.
            foreach (var item in lvButtonList.SelectedItems) {
                selectedButtonList.Remove((SButton)((ListViewItem)item).Tag);
                
                RemoveObjectPanel((SButton)((ListViewItem)item).Tag);

                // If the removed button is the one being edited, the designer loses it and Modify
                // is turned off.
                if (CurrentButton.IsEqual((SButton)((ListViewItem)item).Tag)) {
                    CurrentButton = new SButton();
                    btnModify.Enabled = false;
                }
            }
            FillListView(enDevicefamily);
        }

        /// <summary>
        /// Remove the button if it is in the button editor but not yet added to the button list.
        /// </summary>
        /// <param name="oButton">The button to remove</param>
        private void RemoveButtonFromButtonList(SButton oButton) {
            EnDeviceFamily enDevicefamily = GetCurrentGUIState();
            SButtonImageAbstract selectedButtonList = oButtonList;
            if (enDevicefamily == EnDeviceFamily.TOUCH_UI) {
                selectedButtonList = oButtonList_DMUIC;
            }

            selectedButtonList.Remove(oButton);

            if (CurrentButton.IsEqual(oButton)) {
                CurrentButton = new SButton();
                btnModify.Enabled = false;
            }

            // reload listview
            FillListView(enDevicefamily);
           }
        
        /// <summary>
        /// New Button List
        /// </summary>
        /// <param name="sender">the action fires</param>
        /// <param name="e">the fired event</param>
        private void BtnClear_Click (object sender, EventArgs e) {
            ClearButtonsPanel ();
            
            btnModify.Enabled = false;
        }

        /// <summary>
        /// Clears the button list (Removes the buttons from the internal button list and reloads the ListView with the changed buttonlist)
        /// </summary>
        public void ClearButtonsPanelThreadSafe () {
            try {
                if (this.InvokeRequired) {
                    this.Invoke (new CallDelegate (ClearButtonsPanel));
                    return;
                } else if (this != null) {
                    ClearButtonsPanel ();
                }
            } catch (Exception) {
                // ignored
            }
        }

        /// <summary>
        /// Clears the button list/panel.
        /// </summary>
        private void ClearButtonsPanel () {
            // Only the list of the current family is cleared. The other family keeps its buttons.
            switch (GetCurrentGUIState ()) {
                case EnDeviceFamily.TOUCH:
                    ClearListView ();
                    ClearPanel ();
                    oButtonList.ClearButtons ();

                    // Write General HS-Touch Parameters
                    if (oButtonList.KeyLock) {
                        rbKeyLockEnabled.Checked = true;
                    } else {
                        rbKeyLockDisabled.Checked = true;
                    }

                    cbAutoSleep10Min.Checked = oButtonList.SleepAfter10Min;
                    cbDecimalPointEEPROMWritingIndicator.Checked = oButtonList.DecimalPointEEPROMWritingIndicator;

                    break;
                case EnDeviceFamily.TOUCH_UI:
                    ClearListView ();
                    ClearPanel ();
                    oButtonList_DMUIC.ClearButtons ();
                    break;
            }
        }

        /// <summary>
        /// "Clear" the internal button list => removes the buttons from the list
        /// </summary>
        private void ClearButtons () {
            switch (GetCurrentGUIState ()) {
                case EnDeviceFamily.TOUCH:
                    ClearListView ();
                    oButtonList.ClearButtons ();

                    // Write General HS-Touch Parameters
                    if (oButtonList.KeyLock) {
                        rbKeyLockEnabled.Checked = true;
                    } else {
                        rbKeyLockDisabled.Checked = true;
                    }
                    
                    cbAutoSleep10Min.Checked = oButtonList.SleepAfter10Min;
                    cbDecimalPointEEPROMWritingIndicator.Checked = oButtonList.DecimalPointEEPROMWritingIndicator;
                        
                    break;
                case EnDeviceFamily.TOUCH_UI:
                    ClearListView ();
                    oButtonList_DMUIC.ClearButtons ();
                    break;
            }
        }

        /// <summary>
        /// handles file drop events, opens the dropped file
        /// </summary>
        /// <param name="sFileName">parameter filename</param>
        private void FileDrop (string sFileName) {

            System.IO.FileInfo oFi = new System.IO.FileInfo (sFileName);

            // The extension check is case sensitive, so a file named ".LPT" is ignored. Files with
            // other extensions are dropped without any message.
            if (oFi.Exists && oFi.Extension.Replace (".", "") == "lpt") {
                this.LoadParameterFile (sFileName);
                return;
            } else if (oFi.Exists && (oFi.Extension.Replace (".", "") == "hex" || oFi.Extension.Replace (".", "") == "jos")) {
                this.LoadAndParseHexImageFile (sFileName);
                return;
            }
        }

        /// <summary>
        /// Event fires when a dragged object enters the form
        /// </summary>
        /// <param name="sender">source</param>
        /// <param name="e">parameter</param>
        private void FrmMain_DragEnter (object sender, DragEventArgs e) {
            if (e.Data.GetDataPresent (DataFormats.FileDrop)) {
                e.Effect = DragDropEffects.Copy;
            } else {
                e.Effect = DragDropEffects.None;
            }
        }

        /// <summary>
        ///  Event fires when drop action condludes
        /// </summary>
        /// <param name="sender">source</param>
        /// <param name="e">parameter</param>
        private void FrmMain_DragDrop (object sender, DragEventArgs e) {
            // Only the first dropped file is used.
            if (e.Data.GetData (DataFormats.FileDrop) is Array FileDropList) {
                try {
                    var enEle = FileDropList.GetValue (0).ToString ();
                    // The file is opened through BeginInvoke, so DragDrop returns at once and the
                    // drag source does not wait for a file load that may show dialogs.
                    BeginInvoke (new dDragNDrop (FileDrop), enEle);
                    this.Activate ();
                } catch (Exception ex) {
                    System.Diagnostics.Trace.WriteLine ("Error in Drag'n'Drop function: " + ex.Message);
                }
            }
        }


        #endregion

        #region GUI get/set functions

        /// <summary>
        /// the file path of the application
        /// </summary>
        private GarroVik.Tools.Utilities.SFilePath FilePath {
            get {
                return this.oFilePath;
            }
            set {
                this.oFilePath = value;

                // A default path puts back the plain application title.
                if (!this.oFilePath.HasFilePath) {
                    this.Text = C_APPTITLE;
                    return;
                }

                if (this.oFilePath.HasContainerFilePath) {
                    this.Text = "GARROVIK HSTouchTool - " + this.oFilePath.ContainerFilePath
                        + " (" + this.oFilePath.InnerFileName.ToString() + ")";
                } else {
                    this.Text = "GARROVIK HSTouchTool - " + this.oFilePath.ToString();
                }
            }
        }

        /// <summary>
        /// Gets the selected device type
        /// </summary>
        /// <returns>The devicetype</returns>
        private EnHSTouchType GetSelectedHSTouchDeviceType () {
            if (rbHSTouchIL.Checked) {
                return EnHSTouchType.HSTOUCH_IL;
            }

            // Any state other than IL, including no selection, is treated as UD.
            return EnHSTouchType.HSTOUCH_UD;
        }
        
        #endregion

        #region Files operation events
        
        /// <summary>
        /// will be called on new parameter file 
        /// </summary>
        private void NewParameter () {
            // The file path is reset first, so the title no longer shows the old file.
            FilePath = default (GarroVik.Tools.Utilities.SFilePath);

            // clear corresponding tabs, lists etc.
            this.ClearButtonsPanel ();
            this.ClearButtonDesigner ();

            rbKeyLockEnabled.Checked = true;
            cbAutoSleep10Min.Checked = false;
            cbDecimalPointEEPROMWritingIndicator.Checked = false;

            this.InitSensitivityParameter ();
            this.InitImmunityParameter ();
            this.InitGeneralDMUICParameter (true);

            this.ClearCapsenseParameter (true);

            this.ClearGestureAreaListView ();
            this.ClearGestureAreaDesigner ();

            this.ClearCorrectonFactorWidget0 (true);
            this.ClearCorrectonFactorWidget1 (true);

            ShowResults ("", false);
            btnModify.Enabled = false;
        }

        /// <summary>
        /// New tool strip menu button click
        /// </summary>
        /// <param name="sender">the sender fires the call</param>
        /// <param name="e">the fired event</param>
        private void NewToolStripButton_Click (object sender, EventArgs e) {
            // The flag blocks running this twice at once. The finally block always releases it,
            // even if NewParameter throws.
            if (IsGUILocked) {
                return;
            }

            try {
                IsGUILocked = true;

                NewParameter ();
            } finally {

                IsGUILocked = false;
            }
        }

        /// <summary>
        /// New menu item clicked
        /// </summary>
        /// <param name="sender">the sender fires the call</param>
        /// <param name="e">the fired event</param>
        private void NewMainMenuItem_Click (object sender, EventArgs e) {
            if (IsGUILocked) {
                return;
            }

            try {
                IsGUILocked = true;

                NewParameter ();
            } finally {

                IsGUILocked = false;
            }
        }

        /// <summary>
        /// Gets the file path of the parameter file by means of a file choose dialog, loads the introduced parameter file
        /// </summary>
        /// <returns>communication error</returns>
        private enCommunicationErrors LoadParameterFile () {
            string sTCPFilePath = "";

            lblResults.Text = "";

            sTCPFilePath = ChooseParameterFileOpenDialog (true);
            // Cancelling the dialog is reported as UNKNOWN_ERROR, so callers cannot tell it apart
            // from a real failure.
            if (sTCPFilePath == string.Empty) {
                ShowResults ("User Cancel");
                return enCommunicationErrors.Unknown_Error;
            }

            return LoadParameterFile (sTCPFilePath);
        }

        /// <summary>
        /// Loads the introduced parameter file, stores parameter in parameter object, updates the GUI
        /// </summary>
        /// <param name="sFilePath">filepath of the parameter file</param>
        /// <returns>communication error</returns>
        private enCommunicationErrors LoadParameterFile (string sFilePath) {
            enCommunicationErrors enReturn = enCommunicationErrors.OK;

            lblResults.Text = "";

            ClearButtonDesigner ();

            if (System.IO.File.Exists (sFilePath)) {
                string sInnerFileName = "";
                // The path given is kept for the title, because sFilePath may be replaced by the
                // inner file taken out of the ZIP.
                string sZIPFilePath = sFilePath;
                enReturn = GarroVik.ObjectData.clsFileTypes.getInnerFileFromZIPFile (ref sFilePath, ref sInnerFileName,
                                                         GarroVik.ObjectData.enFileType.IMAGE_TAR_POINTER_FILE);
                if (enReturn != enCommunicationErrors.OK) {
                    ShowResults ("Error Loading Parameter File: " + enReturn.ToString (), true);
                    return enReturn;
                }

                enReturn = ReadParameterFile (sFilePath);

                if (enReturn == enCommunicationErrors.OK) {
                    // The path is stored and added to the recent file list only after a successful
                    // read.
                    FilePath = new GarroVik.Tools.Utilities.SFilePath (sFilePath, sZIPFilePath, sInnerFileName);
                    this.oMRU.AddMRUFilePath (sFilePath);
                    ShowResults ("Success");
                } else {
                    ShowResults ("Error Loading Parameter File: " + enReturn.ToString (), true);
                }

                // The firmware info menu is only enabled after a successful load.
                if (enReturn == enCommunicationErrors.OK) {
                    FlashImageFileInfoToolStripMenuItem.Enabled = true;
                } else {
                    FlashImageFileInfoToolStripMenuItem.Enabled = false;
                }

            } else {
                FlashImageFileInfoToolStripMenuItem.Enabled = false;
                ShowResults ("File Not Found", true);
                enReturn = enCommunicationErrors.FILE_NOT_FOUND_ERROR;
            }
            
            return enReturn;
        }
        #endregion
    }
}
