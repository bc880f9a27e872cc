/*
 * Keeps the form's button editing state in step with the drawing area and handles the related
 * controls. Drawing-area events update CurrentButton, CurrentObjectUnderModification, the key
 * display and btnModify's enabled state, and write finished moves or resizes back through
 * ModifyButtonOfButtonList. Arrow keys move or resize the selection. Trackbar handlers parse
 * control text into bytes stored on the shared oButtonList, and the device-type radio buttons ask
 * before rebuilding the layout. Test handlers round-trip a fixed byte stream and a parameter file,
 * and a set of hex and ASCII conversion helpers sits alongside.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.IO.Ports;
using System.Globalization;
using GarroVik.Tools.Utilities;
using GarroVik.HSTouchTool;

namespace GarroVik.HSTouchTool
{
    public partial class FrmMain
    {
        #region Event Handler  =======================================================
        /// <summary>
        /// Every selected object whose Tag is an SButton is taken out of the button list first, and
        /// only then does RemoveSelectedObjectPanel delete the drawing objects. Objects with a null
        /// or non-SButton Tag are only removed from the panel.
        /// </summary>
        private void BtnRemovePanel_Click(object sender, EventArgs e)
        {
            // ToArray takes a snapshot of the selection, so the loop runs over a fixed array while
            // the button list is being changed.
            GarroVik.UserControls.EnhancedDrawingArea.clsDrawObject[] aoList = System.Linq.Enumerable.ToArray(GetSelectedObjectsPanel());
            foreach (GarroVik.UserControls.EnhancedDrawingArea.clsDrawObject o in aoList)
            {
                if (o.Tag != null)
                {
                    SButton oButton = o.Tag as SButton;
                    if (oButton != null)
                    {
                        RemoveButtonFromButtonList(oButton);
                    }
                }
            }
            this.RemoveSelectedObjectPanel();
        }
        private void BtnClearPanel_Click(object sender, EventArgs e)
        {
            ClearButtonsPanel();
        }         // erases the Panel

        #endregion
        #region Private Methods  =======================================================
        /// <summary>
        /// Handles arrow keys on release. Ctrl resizes with EnPoint.StartpointLeft, Shift resizes
        /// with EnPoint.EndpointRight, and no modifier moves the selection. Left and Right use the
        /// X step and Up and Down use the Y step. All other keys are ignored.
        /// </summary>
        private void EnhDrawingArea_KeyUp(object sender, KeyEventArgs e)
        {
            // The step is at least 1 and the cast below truncates it. For example, a CorrectionX
            // of 0.4 becomes 1, and 2.7 becomes 2.
            double doCorrectionX = Math.Max(CorrectionX, 1);
            double doCorrectionY = Math.Max(CorrectionY, 1);
            // Ctrl is tested before Shift, so Ctrl+Shift+arrow takes the StartpointLeft resize
            // branch.
            if (e.Control)
            {
                switch (e.KeyCode)
                {
                    case Keys.Left:
                        enhDrawingArea.ResizeSelectedObjects(UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnMoveDirection.Left, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnPoint.StartpointLeft, (int)doCorrectionX);
                        break;
                    case Keys.Right:
                        enhDrawingArea.ResizeSelectedObjects(UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnMoveDirection.Right, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnPoint.StartpointLeft, (int)doCorrectionX);
                        break;
                    case Keys.Up:
                        enhDrawingArea.ResizeSelectedObjects(UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnMoveDirection.Up, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnPoint.StartpointLeft, (int)doCorrectionY);
                        break;
                    case Keys.Down:
                        enhDrawingArea.ResizeSelectedObjects(UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnMoveDirection.Down, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnPoint.StartpointLeft, (int)doCorrectionY);
                        break;
                }
            }
            else
            if (e.Shift)
            {
                switch (e.KeyCode)
                {
                    case Keys.Left:
                        enhDrawingArea.ResizeSelectedObjects(UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnMoveDirection.Left, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnPoint.EndpointRight, (int)doCorrectionX);
                        break;
                    case Keys.Right:
                        enhDrawingArea.ResizeSelectedObjects(UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnMoveDirection.Right, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnPoint.EndpointRight, (int)doCorrectionX);
                        break;
                    case Keys.Up:
                        enhDrawingArea.ResizeSelectedObjects(UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnMoveDirection.Up, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnPoint.EndpointRight, (int)doCorrectionY);
                        break;
                    case Keys.Down:
                        enhDrawingArea.ResizeSelectedObjects(UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnMoveDirection.Down, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnPoint.EndpointRight, (int)doCorrectionY);
                        break;
                }
            }
            else
            {
                switch (e.KeyCode)
                {
                    case Keys.Left:
                        enhDrawingArea.MoveSelectedObjects(UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnMoveDirection.Left, (int)doCorrectionX);
                        break;
                    case Keys.Right:
                        enhDrawingArea.MoveSelectedObjects(UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnMoveDirection.Right, (int)doCorrectionX);
                        break;
                    case Keys.Up:
                        enhDrawingArea.MoveSelectedObjects(UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnMoveDirection.Up, (int)doCorrectionY);
                        break;
                    case Keys.Down:
                        enhDrawingArea.MoveSelectedObjects(UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EnMoveDirection.Down, (int)doCorrectionY);
                        break;
                }
            }
        }
        /// <summary>
        /// Runs when the user picks an object. Picking a tagged object first discards a pending
        /// untagged drawing. After that, an SButton Tag makes the object the current button, while
        /// any other Tag, including null, makes it the pending object and disables Modify.
        /// </summary>
        private void EnhDrawingArea_EventToolObjectUserSelected(UserControls.EnhancedDrawingArea.clsDrawObject oDrawingObject)
        {
            if ((oDrawingObject != null) && (oDrawingObject.Tag != null))
            {
                // The pending object is removed only while its Tag is still null, which means it
                // was drawn but never added to the button list. Selecting an existing button
                // therefore throws that unsaved drawing away.
                if ((CurrentObjectUnderModification != null) && (CurrentObjectUnderModification.Tag == null))
                {
                    RemoveObjectUnderModification();// remove if it has not been added to button list, yet
                }
                enhDrawingArea.SelectObject(oDrawingObject);
            }
            if (oDrawingObject == null)
            {
                return;
            }
            // For any object, this runs whether or not the test above passed. If the Tag is not an SButton, the
            // object is treated as a pending new drawing and Modify stays disabled.
            SButton oButton = oDrawingObject.Tag as SButton;
            if (oButton != null)
            {
                CurrentButton = oButton;
                SetButtonKey(CurrentButton);
                // If the button is not in ButtonList, btnModify keeps whatever enabled state it
                // had before.
                if (ButtonList.Contains(oButton))
                {
                    btnModify.Enabled = true;
                }
            }
            else
            {
                CurrentObjectUnderModification = oDrawingObject;
                SetButtonKey(oDrawingObject);
                btnModify.Enabled = false;
            }
        }
        /// <summary>
        /// The Tag is cast straight to SButton and bSelected is not read. A null Tag sets
        /// CurrentButton to null, and a deselection still sets CurrentButton to this object's
        /// button.
        /// </summary>
        private void EnhDrawingArea_EventToolObjectSelectionChanged(UserControls.EnhancedDrawingArea.clsDrawObject oDrawingObject, bool bSelected)
        {
            CurrentButton = (SButton)oDrawingObject.Tag;
        }
        /// <summary>
        /// Acts only on untagged objects, meaning newly drawn ones. Existing buttons that are
        /// re-added at a new position have a Tag and change nothing here.
        /// </summary>
        private void EnhDrawingArea_EventToolObjectAdded(UserControls.EnhancedDrawingArea.clsDrawObject oDrawingObject)
        {
            if (oDrawingObject.Tag == null) // so it is not an already existing button that we put to another position
            {
                // The new object is passed to RemoveObjectUnderModification before it becomes the
                // pending object, so at most one pending drawing is tracked at a time.
                RemoveObjectUnderModification(oDrawingObject);
                CurrentObjectUnderModification = oDrawingObject;
                btnModify.Enabled = false;
                SetButtonUnknown(oDrawingObject);
            }
        }
        /// <summary>
        /// While a new object is being dragged to size, it becomes the pending object and is passed
        /// to SetButton. Modify stays disabled because the object is not yet a listed button.
        /// </summary>
        private void EnhDrawingArea_EventToolObjectAddSizing(UserControls.EnhancedDrawingArea.clsDrawObject oDrawingObject)
        {
            btnModify.Enabled = false;
            CurrentObjectUnderModification = oDrawingObject;
            SetButton(oDrawingObject);
        }
        /// <summary>
        /// Does the same as the AddSizing handler once the sized object has been added.
        /// </summary>
        private void EnhDrawingArea_EventToolObjectAddSizedAdded(UserControls.EnhancedDrawingArea.clsDrawObject oDrawingObject)
        {
            btnModify.Enabled = false;
            CurrentObjectUnderModification = oDrawingObject;
            SetButton(oDrawingObject);
        }
        /// <summary>
        /// Runs repeatedly during a resize drag. It refreshes the key display and enables Modify
        /// for listed buttons, but it does not write to the button list; the Sized handler does
        /// that when the drag ends.
        /// </summary>
        private void EnhDrawingArea_EventToolObjectSizing(UserControls.EnhancedDrawingArea.clsDrawObject oDrawingObject)
        {
            SetButtonKey(oDrawingObject);
            if (oDrawingObject.Tag != null)
            {
                SButton oButton = oDrawingObject.Tag as SButton;
                if (oButton != null)
                {
                    if (ButtonList.Contains(oButton))
                    {
                        btnModify.Enabled = true;
                    }
                }
            }
        }
        /// <summary>
        /// Writes the final geometry back once a resize is done. ModifyButtonOfButtonList is called
        /// for any SButton Tag, including one not in ButtonList; only enabling Modify depends on
        /// list membership.
        /// </summary>
        private void EnhDrawingArea_EventToolObjectSized(UserControls.EnhancedDrawingArea.clsDrawObject oDrawingObject) // ToolObject has been already modified
        {
            SetButtonKey(oDrawingObject);
            enhDrawingArea.SelectObject(oDrawingObject);
            if (oDrawingObject.Tag != null)
            {
                SButton oButton = oDrawingObject.Tag as SButton;
                if (oButton != null)
                {
                    ModifyButtonOfButtonList(oButton);
                    if (ButtonList.Contains(oButton))
                    {
                        btnModify.Enabled = true;
                    }
                }
            }
        }
        /// <summary>
        /// Does the same as the Sized handler after a move: it selects the object, writes the
        /// SButton back with ModifyButtonOfButtonList, and enables Modify for listed buttons.
        /// </summary>
        private void EnhDrawingArea_EventToolObjectMoved(UserControls.EnhancedDrawingArea.clsDrawObject oDrawingObject)// ToolObject has been already modified
        {
            SetButtonKey(oDrawingObject);
            enhDrawingArea.SelectObject(oDrawingObject);
            if (oDrawingObject.Tag != null)
            {
                SButton oButton = oDrawingObject.Tag as SButton;
                if (oButton != null)
                {
                    ModifyButtonOfButtonList(oButton);
                    if (ButtonList.Contains(oButton))
                    {
                        btnModify.Enabled = true;
                    }
                }
            }
        }
        /// <summary>
        /// Runs during a move drag and mirrors the Sizing handler. It updates the display and the
        /// Modify state but does not write to the list.
        /// </summary>
        private void EnhDrawingArea_EventToolObjectMoving(UserControls.EnhancedDrawingArea.clsDrawObject oDrawingObject)
        {
            SetButtonKey(oDrawingObject);
            if (oDrawingObject.Tag != null)
            {
                SButton oButton = oDrawingObject.Tag as SButton;
                if (oButton != null)
                {
                    if (ButtonList.Contains(oButton))
                    {
                        btnModify.Enabled = true;
                    }
                }
            }
        }
        /// <summary>
        /// Pulls the object back inside the drawing area. The checks run in order: left, top,
        /// right, bottom. For example, with an area width of 100, an object at Left 90 with Width
        /// 30 has Right 120, so it moves to Left 70. An object wider than the area ends up with a
        /// negative Left, because the right check runs last.
        /// </summary>
        private void LimitDrawingObjectPosToDrawingArea(UserControls.EnhancedDrawingArea.clsDrawObject oDrawingObject)
        {
            if (oDrawingObject.Left < 0)
            {
                oDrawingObject.MoveTo(0, oDrawingObject.Top);
            }
            if (oDrawingObject.Top < 0)
            {
                oDrawingObject.MoveTo(oDrawingObject.Left, 0);
            }
            if (oDrawingObject.Right > this.enhDrawingArea.Width)
            {
                oDrawingObject.MoveTo(this.enhDrawingArea.Width - oDrawingObject.Width, oDrawingObject.Top);
            }
            if (oDrawingObject.Bottom > this.enhDrawingArea.Height)
            {
                oDrawingObject.MoveTo(oDrawingObject.Left, this.enhDrawingArea.Height - oDrawingObject.Height);
            }
        }
        private void EnhDrawingArea_EventToolObjectRemoved(UserControls.EnhancedDrawingArea.clsDrawObject oDrawingObject)
        {
        }
        private void EnhDrawingArea_EventToolObjectAllRemoved()
        {
        }
        #endregion


        /// <summary>
        /// Parses a fixed byte stream into a new SButtonImage, rebuilds a stream from it and
        /// compares the two byte by byte. It returns false if parsing fails or any compared byte
        /// differs. It also reinitialises the list view and replaces the form's oButtonList.
        /// </summary>
        private bool TestButtonParseAndBuild()
        {
            bool bReturnValue = false;

            InitListView();

            byte[] aTestStream = {0xCA,0x07,
            0x04,0x01,0x07,0x5B,0x17,0xD7,
            0x05,0x01,0x17,0x5B,0x29,0xD7,
            0x06,0x01,0x29,0x5B,0x3C,0xD7,
            0x07,0x01,0x3C,0x5B,0x4C,0xD7,
            0x00,0x01,0xAD,0x5B,0xBD,0xD7,
            0x02,0x01,0xBD,0x5B,0xCD,0xD7,
            0x0A,0x01,0xE6,0x5B,0xF4,0xD7,
            0x00,0x71,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,0xFF,
            0xBA,0xBE};
            // From this point on, the shared oButtonList holds the parsed test content, which
            // BtnTest_Click then shows through FillListView.
            oButtonList = new SButtonImage();
            if (oButtonList.SetFromByteStream(aTestStream))
            {
                byte[] aoByteStream = oButtonList.GetByteStream();
                bReturnValue = true;

                // The bound comes from the rebuilt stream's length, and its final byte is never
                // compared.
                for (int i = 0; i < aoByteStream.Length - 1; i++)// -1 to exclude CRC
                {
                    if (aTestStream[i] != aoByteStream[i])
                    {
                        bReturnValue = false;
                        break;
                    }
                }
            }

            return bReturnValue;
        }
        /// <summary>
        /// Converts the current oButtonList to hex text, saves it with SaveLPTParameterFile and
        /// reads it back. It returns true only when the save reports OK and the reloaded text
        /// matches. Any exception, including one from a null oButtonList, gives false.
        /// </summary>
        private bool TestSaveLoadLPT()
        {
            bool bReturnValue = false;

            string sFilename = @"C:\temp\test.lpt";

            try
            {
                string sCode = GarroVik.Tools.Utilities.clsConvert.convertBytesToHexString(oButtonList.GetByteStream());
                if (this.SaveLPTParameterFile(sFilename, sCode) == enCommunicationErrors.OK)
                {
                    string sHexCode = String.Empty;
                    // Now load file again to check if data is the same
                    this.LoadLPTParameterFile(sFilename, ref sHexCode);
                    byte[] abData = GarroVik.Tools.Utilities.clsConvert.convertHexStringToBytes(sHexCode);

                    // String.Compare with no options uses the current culture's comparison rules,
                    // not an ordinal byte comparison.
                    bReturnValue = (String.Compare(sCode, sHexCode) == 0);
                }
                else
                {
                    bReturnValue = false;
                }
            }
            catch (Exception)
            {
                bReturnValue = false;
            }

            return bReturnValue;
        }
        /// <summary>
        /// The test's return value is ignored; the result can only be seen through the refreshed
        /// list view.
        /// </summary>
        private void BtnTest_Click(object sender, EventArgs e)
        {
            TestButtonParseAndBuild();
            FillListView(EnDeviceFamily.TOUCH);
        }
        private void BtnTest2_Click(object sender, EventArgs e)
        {
            TestSaveLoadLPT();
        }
        /// <summary>
        /// Parses two hex characters at a time. If the length is odd, the trailing character is
        /// dropped, both by the array size and by the loop test. For example, "0A1" gives { 0x0A }.
        /// A non-hex pair throws FormatException.
        /// </summary>
        private byte[] StringToBytes(string strInput)
        {
            int numHexChars = 0;
            int convPos = 0;
            byte[] bytes = new byte[strInput.Length / 2];
            while (strInput.Length > numHexChars + 1)
            {
                // Two hex digits can be at most 0xFF, so ToByte below cannot overflow.
                long lngRadix16 = System.Convert.ToInt32(strInput.Substring(numHexChars, 2), 16);
                bytes[convPos] = System.Convert.ToByte(lngRadix16);
                numHexChars += 2;
                convPos++;
            }
            return bytes;
        }
        /// <summary>
        /// Produces uppercase hex with two digits per byte. For example, { 0x0A, 0xFF } gives
        /// "0AFF". It builds the result by repeated string concatenation.
        /// </summary>
        private string BytesToString(byte[] bytes_Input)
        {
            string strTemp = "";

            for (int i = 0; i <= bytes_Input.GetUpperBound(0); i++)
            {
                int intTemp = int.Parse(bytes_Input[i].ToString());

                strTemp += intTemp.ToString("X").PadLeft(2, '0');
            }
            return strTemp;
        }
        /// <summary>
        /// ASCIIEncoding replaces characters above 127 with '?', so non-ASCII text does not survive
        /// a round trip.
        /// </summary>
        private byte[] StringToByteArrayASCIIEncoding(string str)
        {
            return new System.Text.ASCIIEncoding().GetBytes(str);
        }
        /// <summary>
        /// Decoding also turns bytes above 127 into '?'.
        /// </summary>
        private string ByteArrayToStringASCIIEncoding(byte[] arr)
        {
            return new System.Text.ASCIIEncoding().GetString(arr);
        }
        /// <summary>
        /// Produces lowercase hex with two digits per byte, so { 0x0A, 0xFF } gives "0aff".
        /// ByteArrayToString2 gives "0AFF" for the same input.
        /// </summary>
        public static string ByteArrayToString(byte[] ba)
        {
            StringBuilder hex = new StringBuilder(ba.Length * 2);
            foreach (byte b in ba)
            {
                hex.AppendFormat("{0:x2}", b);
            }
            return hex.ToString();
        }
        /// <summary>
        /// BitConverter writes uppercase pairs separated by dashes, such as "0A-FF", and removing
        /// the dashes leaves "0AFF".
        /// </summary>
        public static string ByteArrayToString2(byte[] ba)
        {
            return BitConverter.ToString(ba).Replace("-", "");
        }
        /// <summary>
        /// With an odd length, the last Substring(i, 2) runs past the end and throws
        /// ArgumentOutOfRangeException. For example, "ABC" fails at i = 2, unlike StringToBytes,
        /// which drops the extra character.
        /// </summary>
        public static byte[] StringToByteArray(string hex)
        {
            int NumberChars = hex.Length;
            byte[] bytes = new byte[NumberChars / 2];
            for (int i = 0; i < NumberChars; i += 2) bytes[i / 2] = Convert.ToByte(hex.Substring(i, 2), 16);
            return bytes;
        }
        /// <summary>
        /// Reads characters in pairs through a StringReader. NumberChars rounds down, so an odd
        /// trailing character is never read. Hex digits are accepted in either case.
        /// </summary>
        public static byte[] StringToByteArray2(string hex)
        {
            int NumberChars = hex.Length / 2;
            byte[] bytes = new byte[NumberChars];
            using (var sr = new StringReader(hex))
            {
                for (int i = 0; i < NumberChars; i++) bytes[i] = Convert.ToByte(new string(new char[2] { (char)sr.Read(), (char)sr.Read() }), 16);
            }
            return bytes;
        }

        #region Controls with Immunity Parameters
        /// <summary>
        /// The whole immunity group follows the menu item's check state; the values it holds are
        /// not changed.
        /// </summary>
        private void EnableImmunityParametertoolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.gbImmunityParameter.Enabled = EnableImmunityParametertoolStripMenuItem.Checked;
        }
        /// <summary>
        /// This handler and the five below it share one pattern. If HasImmunityParameter is false,
        /// an SImmunityParameter is created first; then one byte field is set. The value is read
        /// from the trackbar's Text, not from strChangedValue.
        /// </summary>
        private void EtbSendKeyDelay_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                if (!oButtonList.HasImmunityParameter)
                {
                    oButtonList.ImmunityParameter = new SImmunityParameter();
                }
                // Removes the current culture's group separator before parsing. For example,
                // "1,000" becomes "1000", byte.Parse overflows, and the catch leaves the stored
                // value unchanged. Negative or non-numeric text is also ignored.
                byte btemp = byte.Parse(((GarroVik.UserControls.EnhancedTrackbar)oTB).Text.Replace(NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.ImmunityParameter.SendKeyDelay = btemp;
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Same pattern; it sets SendKeyDelayHighNoise.
        /// </summary>
        private void EtbSendKeyDelayHighNoise_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                if (!oButtonList.HasImmunityParameter)
                {
                    oButtonList.ImmunityParameter = new SImmunityParameter();
                }
                byte btemp = byte.Parse(((GarroVik.UserControls.EnhancedTrackbar)oTB).Text.Replace(NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.ImmunityParameter.SendKeyDelayHighNoise = btemp;
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Same pattern; it sets KeyDetectionDelay.
        /// </summary>
        private void EtbKeyDetectionDelay_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                if (!oButtonList.HasImmunityParameter)
                {
                    oButtonList.ImmunityParameter = new SImmunityParameter();
                }
                byte btemp = byte.Parse(((GarroVik.UserControls.EnhancedTrackbar)oTB).Text.Replace(NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.ImmunityParameter.KeyDetectionDelay = btemp;
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Same pattern; it sets KeyHistory.
        /// </summary>
        private void EtbKeyHistory_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                if (!oButtonList.HasImmunityParameter)
                {
                    oButtonList.ImmunityParameter = new SImmunityParameter();
                }
                byte btemp = byte.Parse(((GarroVik.UserControls.EnhancedTrackbar)oTB).Text.Replace(NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.ImmunityParameter.KeyHistory = btemp;
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Same pattern; it sets SelfTouchNoiseThreshLow.
        /// </summary>
        private void EtbSelfTouchNoiseThreshLow_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                if (!oButtonList.HasImmunityParameter)
                {
                    oButtonList.ImmunityParameter = new SImmunityParameter();
                }
                byte btemp = byte.Parse(((GarroVik.UserControls.EnhancedTrackbar)oTB).Text.Replace(NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.ImmunityParameter.SelfTouchNoiseThreshLow = btemp;
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Same pattern; it sets SelfTouchNoiseThreshHigh.
        /// </summary>
        private void EtbSelfTouchNoiseThreshHigh_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                if (!oButtonList.HasImmunityParameter)
                {
                    oButtonList.ImmunityParameter = new SImmunityParameter();
                }
                byte btemp = byte.Parse(((GarroVik.UserControls.EnhancedTrackbar)oTB).Text.Replace(NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.ImmunityParameter.SelfTouchNoiseThreshHigh = btemp;
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Same pattern; it sets SelfTouchNoiseThreshBlock.
        /// </summary>
        private void EtbSelfTouchNoiseThreshBlock_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                if (!oButtonList.HasImmunityParameter)
                {
                    oButtonList.ImmunityParameter = new SImmunityParameter();
                }
                byte btemp = byte.Parse(((GarroVik.UserControls.EnhancedTrackbar)oTB).Text.Replace(NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.ImmunityParameter.SelfTouchNoiseThreshBlock = btemp;
            }
            catch (Exception)
            {
            }
        }
        #endregion

        /// <summary>
        /// Enables or disables the four advanced label and trackbar pairs together to match the
        /// menu check. The values are kept while they are disabled.
        /// </summary>
        private void EnableAdvancedSettingsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.lblMutScanTime.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
            this.etbMutScanTime.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
            this.lblMutTouchThresh.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
            this.etbMutTouchThresh.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
            this.lblSelfScanTime.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
            this.etbSelfScanTime.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
            this.lblSelfTouchThresh.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
            this.etbSelfTouchThresh.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
        }
        /// <summary>
        /// The advanced handlers write directly to oButtonList fields without an immunity object.
        /// They use the same separator stripping as the immunity handlers, and they ignore any
        /// value that does not parse into a byte.
        /// </summary>
        private void EtbSelfTouchThresh_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                byte btemp = byte.Parse(((GarroVik.UserControls.EnhancedTrackbar)oTB).Text.Replace(NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.SelfTouchThresh = btemp;
            }
            catch (Exception)
            {
            }
        }
        private void EtbSelfScanTime_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                byte btemp = byte.Parse(((GarroVik.UserControls.EnhancedTrackbar)oTB).Text.Replace(NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.SelfScanTime = btemp;
            }
            catch (Exception)
            {
            }
        }
        private void EtbMutThresh_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                byte btemp = byte.Parse(((GarroVik.UserControls.EnhancedTrackbar)oTB).Text.Replace(NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.MutTouchThresh = btemp;
            }
            catch (Exception)
            {
            }
        }
        private void EtbMutScanTime_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                byte btemp = byte.Parse(((GarroVik.UserControls.EnhancedTrackbar)oTB).Text.Replace(NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
                oButtonList.MutScanTime = btemp;
            }
            catch (Exception)
            {
            }
        }
        private void RbHSTouchUD_CheckedChanged(object sender, EventArgs e)
        {

        }
        private void RbHSTouchIL_CheckedChanged(object sender, EventArgs e)
        {

        }
        private void RbHSCTouchUDWRK_CheckedChanged(object sender, EventArgs e)
        {

        }
        /// <summary>
        /// The invalid-button check and confirmation run only when the radio button is not yet
        /// checked. If it is already checked, bDoSwitch stays true and the layout is rebuilt
        /// anyway. Cancel leaves the device type as it was.
        /// </summary>
        private void RbHSTouchUD_Click(object sender, EventArgs e)
        {
            RadioButton rbSender = (RadioButton)sender;
            bool bDoSwitch = true;
            if (!rbSender.Checked)
            {
                if (CheckReinitButtonType(EnHSTouchType.HSTOUCH_UD))
                {
                    if (MessageBox.Show("Some buttons are invalid for this device type. OK to ignore warning!", "Do you want to switch?", MessageBoxButtons.OKCancel) == DialogResult.Cancel)
                    {
                        bDoSwitch = false;
                    }
                }
            }

            if (bDoSwitch)
            {
                // Layout is suspended so the radio, layout and list view changes below are laid
                // out once when ResumeLayout runs.
                SuspendLayout();
                // The radio state and device layout are set before ReinitButtonsForNewLayout, and
                // the list view is refilled last from the result.
                SetCheckStateRadioButtons(EnHSTouchType.HSTOUCH_UD);
                ReinitButtonsForNewLayout();
                FillListView(EnDeviceFamily.TOUCH);
                ResumeLayout();
            }
        }
        /// <summary>
        /// Same flow as RbHSTouchUD_Click, for EnHSTouchType.HSTOUCH_IL.
        /// </summary>
        private void RbHSTouchIL_Click(object sender, EventArgs e)
        {
            RadioButton rbSender = (RadioButton)sender;
            bool bDoSwitch = true;
            if (!rbSender.Checked)
            {
                if (CheckReinitButtonType(EnHSTouchType.HSTOUCH_IL))
                {
                    if (MessageBox.Show("Some buttons are invalid for this device type. OK to ignore warning!", "Do you want to switch?", MessageBoxButtons.OKCancel) == DialogResult.Cancel)
                    {
                        bDoSwitch = false;
                    }
                }
            }

            if (bDoSwitch)
            {
                SuspendLayout();
                SetCheckStateRadioButtons(EnHSTouchType.HSTOUCH_IL);
                ReinitButtonsForNewLayout();
                FillListView(EnDeviceFamily.TOUCH);
                ResumeLayout();
            }
        }
        /// <summary>
        /// Same flow as RbHSTouchUD_Click, for EnHSTouchType.HSCTOUCH_UD_WRK.
        /// </summary>
        private void RbHSCTouchUDWRK_Click(object sender, EventArgs e)
        {
            RadioButton rbSender = (RadioButton)sender;
            bool bDoSwitch = true;
            if (!rbSender.Checked)
            {
                if (CheckReinitButtonType(EnHSTouchType.HSCTOUCH_UD_WRK))
                {
                    if (MessageBox.Show("Some buttons are invalid for this device type. OK to ignore warning!", "Do you want to switch?", MessageBoxButtons.OKCancel) == DialogResult.Cancel)
                    {
                        bDoSwitch = false;
                    }
                }
            }

            if (bDoSwitch)
            {
                SuspendLayout();
                SetCheckStateRadioButtons(EnHSTouchType.HSCTOUCH_UD_WRK);
                ReinitButtonsForNewLayout();
                FillListView(EnDeviceFamily.TOUCH);
                ResumeLayout();
            }
        }
        /// <summary>
        /// Checks exactly one of the three radio buttons and runs the matching layout init. An
        /// unlisted enum value falls back to the UD layout and then shows an error box.
        /// </summary>
        private void SetCheckStateRadioButtons(EnHSTouchType oEnHSTouchType)
        {
            switch (oEnHSTouchType)
            {
                case EnHSTouchType.HSTOUCH_UD:
                    rbHSTouchUD.Checked = true;
                    rbHSTouchIL.Checked = false;
                    rbHSCTouchUDWRK.Checked = false;
                    InitHSTouchUDLayout();
                    break;
                case EnHSTouchType.HSTOUCH_IL:
                    rbHSTouchUD.Checked = false;
                    rbHSTouchIL.Checked = true;
                    rbHSCTouchUDWRK.Checked = false;
                    InitHSTouchILLayout();
                    break;
                case EnHSTouchType.HSCTOUCH_UD_WRK:
                    rbHSTouchUD.Checked = false;
                    rbHSTouchIL.Checked = false;
                    rbHSCTouchUDWRK.Checked = true;
                    InitHSCTouchUDWRKLayout();
                    break;
                default:
                    rbHSTouchUD.Checked = true;
                    rbHSTouchIL.Checked = false;
                    rbHSCTouchUDWRK.Checked = false;
                    InitHSTouchUDLayout();
                    MessageBox.Show("ERROR: Handset type not defined. Software is probably outdated.", "Internal ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    break;
            }
        }



    }
}
