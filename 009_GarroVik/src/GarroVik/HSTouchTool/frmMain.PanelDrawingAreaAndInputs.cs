/*
 * Links the button list of a touch layout to the on-screen drawing area, and lets the user edit it
 * there. Each SButton is turned into a clsDrawRectangle, scaled by CorrectionX and CorrectionY,
 * and the two point at each other through their Tag properties, so any event on a drawn object can
 * be traced back to its button. Drawing-area events for selecting, adding, sizing and moving
 * objects update CurrentButton, CurrentObjectUnderModification and btnModify.Enabled, and write
 * finished moves and resizes back through ModifyButtonOfButtonList. Arrow keys nudge or resize the
 * selected objects, and the trackbar handlers store scan and threshold bytes into oButtonList. The
 * handset-type radio buttons switch layouts after warning about keys the target type cannot hold;
 * the file also holds test routines and hex/byte conversion helpers.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.IO;

using System.Collections;

using Garrovik.Tools;
using Garrovik.Tools.clsHandsetData;
using Garrovik.Tools.Utilities;
using Garrovik.Tools.HandsetCommunication;
using Garrovik.UserControls;
using Garrovik.UserControls.EnhancedDrawingArea;
using Garrovik.Tools.Updating;


using Garrovik.Communication.Usb;

using Garrovik.Tools.Logging;
using System.Text;
using Garrovik.Tools.Localization;


namespace Garrovik.HSTouchTool
{
    public partial class frmMain : clsDPIAwarenessForm, EnhancedDrawingArea.IForm
    {
        #region GetSelectedObjectsPanel

        /// <summary>
        /// Passes through whatever the drawing area reports as selected, and callers then follow
        /// each object's Tag back to its SButton.
        /// </summary>
        private IEnumerable<clsDrawObject> GetSelectedObjectsPanel()
        {
            return this.enhDrawingArea.GetSelectedObjects();
        }

        #endregion

        #region ClearObjectList

        private void ClearPanel()
        {
            this.enhDrawingArea.ClearAll();

            return;
        }

        #endregion

        #region DrawObject

        /// <summary>
        /// Only a Tag whose runtime type derives from clsDrawObject is added, because IsSubclassOf
        /// is strict; a Tag whose type is exactly clsDrawObject, or a null Tag, leaves the drawing
        /// area unchanged. The button is returned as given so calls can be chained, as
        /// ModifyObjectPanel does.
        /// </summary>
        private SButton DrawObjectPanel(SButton oNewButton)
        {
            if (oNewButton.Tag != null && oNewButton.Tag.GetType().IsSubclassOf(typeof(clsDrawObject)))
            {
                this.enhDrawingArea.AddNewObject((clsDrawObject)oNewButton.Tag);
            }

            return oNewButton;
        }

        #endregion

        #region RemoveObject

        /// <summary>
        /// Mirrors DrawObjectPanel: the drawing object is found through the button's Tag, so the
        /// button must have been through SetObjectButtonTag for anything to be removed.
        /// </summary>
        private SButton RemoveObjectPanel(SButton oNewButton)
        {
            if (oNewButton.Tag != null && oNewButton.Tag.GetType().IsSubclassOf(typeof(clsDrawObject)))
            {
                this.enhDrawingArea.RemoveObject((clsDrawObject)oNewButton.Tag);
            }

            return oNewButton;
        }

        #endregion

        #region ModifyObject

        /// <summary>
        /// The old rectangle is removed through the old button's Tag, then a fresh rectangle is
        /// built from the new button's coordinates and added; the old and new buttons can therefore
        /// be different instances.
        /// </summary>
        private SButton ModifyObjectPanel(SButton oOldButton, SButton oNewButton)
        {
            RemoveObjectPanel(oOldButton);
            DrawObjectPanel(SetObjectButtonTag(oNewButton));

            return oNewButton;
        }

        #endregion

        #region SetObjectButtonTag

        /// <summary>
        /// Builds the drawing rectangle for a button and links the two both ways, replacing any
        /// earlier Tag on the button.
        /// </summary>
        private SButton SetObjectButtonTag(SButton oButton)
        {
            double dCorrectionX = CorrectionX; //multiply to convert from touch to panel coordinates
            double dCorrectionY = CorrectionY; //multiply to convert from touch to panel coordinates


            int iDisplayX1, iDisplayY1, iDisplayWidth, iDisplayHeight;


            clsDrawRectangle oDrawRectangle = null;

            // The left edge is whichever of X1 and X2 is smaller, so a button stored with reversed
            // corners still draws from its left side; for example X1 = 100, X2 = 40 and
            // CorrectionX = 0.5 give a display X of 20.
            if (oButton.X1 <= oButton.X2)
            {
                iDisplayX1 = (int) Math.Round(oButton.X1 * dCorrectionX, 0);
            }
            else
            {
                iDisplayX1 = (int) Math.Round(oButton.X2 * dCorrectionX, 0);
            } 
     
            // The same rule applies to the top edge: the smaller of Y1 and Y2 is scaled.
            if (oButton.Y1 <= oButton.Y2)
            {
                iDisplayY1 = (int) Math.Round(oButton.Y1 * dCorrectionY, 0);
            }
            else
            {
                iDisplayY1 = (int) Math.Round(oButton.Y2 * dCorrectionY, 0);
            } 

            // Math.Round with zero digits rounds halves to the nearest even number, so a scaled
            // width of 12.5 becomes 12 and 13.5 becomes 14.
            iDisplayWidth = (int)Math.Round(oButton.Width * dCorrectionX, 0);
            iDisplayHeight = (int)Math.Round(oButton.Heigth * dCorrectionY, 0);  

            // When FunctionIDCode has an entry for the button's key, that entry is passed to the
            // rectangle's constructor; otherwise the overload without it is used.
            if (this.FunctionIDCode.ContainsKey(oButton.Key))
            {
                oDrawRectangle = new clsDrawRectangle (iDisplayX1, iDisplayY1, iDisplayWidth, iDisplayHeight, this.FunctionIDCode[oButton.Key], oButton);                
            }
            else
            {
                oDrawRectangle = new clsDrawRectangle(iDisplayX1, iDisplayY1, iDisplayWidth, iDisplayHeight, oButton);              
            }
            
            // The two Tags must point at each other: drawing-area events reach the button through
            // the rectangle's Tag, and removal reaches the rectangle through the button's Tag.
            oButton.Tag = oDrawRectangle;            
            oDrawRectangle.Tag = oButton;          


            return oButton;
        }

        #endregion

        #region enhDrawingArea_Load

        private void enhDrawingArea_Load(object sender, EventArgs e)
        {
            // The form is handed to the drawing area through its IForm interface before any colors
            // or pens are set.
            this.enhDrawingArea.Initialize(this);

            //Set the colors for button drawing
            this.enhDrawingArea.DrawColor = Color.Red;
            // Selected objects are drawn in blue and unselected ones in black, both for existing
            // buttons and for objects the user is adding.
            this.enhDrawingArea.SelectedColor = Color.Blue;
            this.enhDrawingArea.UnSelectedColor = Color.Black;

            this.enhDrawingArea.UserAddingSelectedColor = Color.Blue;
            this.enhDrawingArea.UserAddingUnSelectedColor = Color.Black;


            // Dashed pens mark objects being drawn or added, while dotted pens mark existing
            // objects, with a separate dotted style for selected and unselected ones.
            this.enhDrawingArea.DrawingPenType = clsDrawingPens.PenType.Dash;

            this.enhDrawingArea.SelectedPenType = clsDrawingPens.PenType.SelectedDottedLine;
            this.enhDrawingArea.UnSelectedPenType = clsDrawingPens.PenType.UnSelectedDottedLine;

            this.enhDrawingArea.UserAddingSelectedPenType = clsDrawingPens.PenType.Dash;
            this.enhDrawingArea.UserAddingUnSelectedPenType = clsDrawingPens.PenType.Dash;
            return;
        }

        #endregion

        #region enhDrawingArea_MouseClick

        private void enhDrawingArea_MouseClick(object sender, MouseEventArgs e)
        {
            // Clicking gives the drawing area keyboard focus, so arrow keys then reach
            // enhDrawingArea_KeyUp.
            this.enhDrawingArea.Select();
            return;
        }

        #endregion

        #region btnAddPanel_Click

        private void btnAddPanel_Click(object sender, EventArgs e)
        {
            DrawButtonToolPanel();
            return;
        }

        #endregion

        #region btnSelectPanel_Click

        private void btnSelectPanel_Click(object sender, EventArgs e)
        {
            SelectObjectsToolPanel();
            return;
        }

        #endregion

        #region btnFront_Click

        private void btnFront_Click(object sender, EventArgs e)
        {
            MoveToFrontSelectedObjectsPanel();
            return;
        }

        #endregion

        #region btnBack_Click

        private void btnBack_Click(object sender, EventArgs e)
        {
            MoveToBackSelectedObjectsPanel();
            return;
        }

        #endregion

        #region btnRemovePanel_Click

        private void btnRemovePanel_Click(object sender, EventArgs e)
        {           
            // The buttons behind the selected drawing objects are taken out of the button list
            // first; objects whose Tag is not an SButton are skipped here and only removed from
            // the drawing area.
            foreach (var oObject in this.GetSelectedObjectsPanel())
            {
                if (oObject.Tag != null && oObject.Tag is SButton)
                {
                    RemoveButtonFromButtonList((SButton)oObject.Tag);
                }
            }

            RemoveSelectedObjectPanel();
            return;
        }

        #endregion

        #region btnClearPanel_Click

        private void btnClearPanel_Click(object sender, EventArgs e)
        {
            this.ClearButtonsPanel();
            return;
        }

        #endregion

        #region enhDrawingArea_KeyUp

        /// <summary>
        /// Arrow keys alone move the selection, Shift plus an arrow resizes it through point P2,
        /// and Ctrl plus an arrow resizes it through both points. Ctrl is checked first, so
        /// Ctrl+Shift acts like Ctrl, and any non-arrow key returns without changing anything.
        /// </summary>
        private void enhDrawingArea_KeyUp(object sender, KeyEventArgs e)
        {
            // The step is at least 1 and is cut to an int when passed, so a correction of 0.6
            // gives a step of 1 and 2.7 gives a step of 2.
            double dCorrectionX = Math.Max (CorrectionX, 1.0);  //multiply to convert from touch to panel coordinates
            double dCorrectionY = Math.Max (CorrectionY, 1.0);  //multiply to convert from touch to panel coordinates

            if (e.Control)
            {
                switch (e.KeyCode)
                {
                    case Keys.Left:
                        {
                            this.enhDrawingArea.ResizeSelectedObjects(EnhancedDrawingArea.EnMoveDirection.LEFT, EnhancedDrawingArea.EnPoint.BOTH, (int)dCorrectionX); break;
                        }

                    case Keys.Right:
                        {
                            this.enhDrawingArea.ResizeSelectedObjects(EnhancedDrawingArea.EnMoveDirection.RIGHT, EnhancedDrawingArea.EnPoint.BOTH, (int)dCorrectionX); break;
                        }
                    case Keys.Up:
                        {
                            this.enhDrawingArea.ResizeSelectedObjects(EnhancedDrawingArea.EnMoveDirection.UP, EnhancedDrawingArea.EnPoint.BOTH, (int)dCorrectionY); break;
                        }

                    case Keys.Down:
                        {
                            this.enhDrawingArea.ResizeSelectedObjects(EnhancedDrawingArea.EnMoveDirection.DOWN, EnhancedDrawingArea.EnPoint.BOTH, (int)dCorrectionY); break;
                        }

                    default:
                        {
                            return;
                        }
                }

                return;
            }

            // Reached only when Ctrl is not held.
            if (e.Shift)
            {
                switch (e.KeyCode)
                {
                    case Keys.Left:
                        {
                            this.enhDrawingArea.ResizeSelectedObjects(EnhancedDrawingArea.EnMoveDirection.LEFT, EnhancedDrawingArea.EnPoint.P2, (int)dCorrectionX); break;
                        }

                    case Keys.Right:
                        {
                            this.enhDrawingArea.ResizeSelectedObjects(EnhancedDrawingArea.EnMoveDirection.RIGHT, EnhancedDrawingArea.EnPoint.P2, (int)dCorrectionX); break;
                        }
                    case Keys.Up:
                        {
                            this.enhDrawingArea.ResizeSelectedObjects(EnhancedDrawingArea.EnMoveDirection.UP, EnhancedDrawingArea.EnPoint.P2, (int)dCorrectionY); break;
                        }

                    case Keys.Down:
                        {
                            this.enhDrawingArea.ResizeSelectedObjects(EnhancedDrawingArea.EnMoveDirection.DOWN, EnhancedDrawingArea.EnPoint.P2, (int)dCorrectionY); break;
                        }

                    default:
                        {
                            return;
                        }
                }

                return;
            }


         
                // Reached only when neither Ctrl nor Shift is held, and moves the selection
                // without resizing it.
                switch (e.KeyCode)
                {
                    case Keys.Left:
                        {
                            this.enhDrawingArea.MoveSelectedObjects(EnhancedDrawingArea.EnMoveDirection.LEFT, (int)dCorrectionX); break;
                        }

                    case Keys.Right:
                        {
                            this.enhDrawingArea.MoveSelectedObjects(EnhancedDrawingArea.EnMoveDirection.RIGHT, (int)dCorrectionX); break;
                        }
                    case Keys.Up:
                        {
                            this.enhDrawingArea.MoveSelectedObjects(EnhancedDrawingArea.EnMoveDirection.UP, (int)dCorrectionY); break;
                        }

                    case Keys.Down:
                        {
                            this.enhDrawingArea.MoveSelectedObjects(EnhancedDrawingArea.EnMoveDirection.DOWN, (int)dCorrectionY); break;
                        }

                    default:
                        {
                            return;
                        }
                }        



            return;
        }

        #endregion

        #region enhDrawingArea_EventToolObjectUserSelected

        /// <summary>
        /// Handles a click on a drawn object. A click on an object that has a Tag first discards an
        /// unlinked object still under modification, then selects the clicked one. An object linked
        /// to an SButton becomes CurrentButton, and Modify is enabled only when that button is in
        /// oButtonList. An object without a button becomes the object under modification, with
        /// Modify disabled.
        /// </summary>
        private void enhDrawingArea_EventToolObjectUserSelected(clsDrawObject oDrawingObject)
        {
            // An object with a null Tag is not selected here, though it still reaches the else
            // branch below.
            if (oDrawingObject != null && oDrawingObject.Tag != null)
            {
                // An object under modification with a null Tag was drawn freehand and never turned
                // into a button, so it is removed before another object takes the selection.
                if (this.CurrentObjectUnderModification != null && this.CurrentObjectUnderModification.Tag == null)
                {
                    RemoveObjectUnderModification();
                }

                this.enhDrawingArea.SelectObject(oDrawingObject);
            }

            if (oDrawingObject == null)
            {
                return;
            }

            if (oDrawingObject.Tag != null && oDrawingObject.Tag is SButton)
            {
                this.CurrentButton = (SButton)oDrawingObject.Tag;
                this.SetButtonKey(this.CurrentButton);
                // Btn Modify stays unchanged, rather than being set to false, when the button is
                // not in the list.
                if (this.oButtonList.Contains((SButton)oDrawingObject.Tag))
                {
                    this.btnModify.Enabled = true;
                }                
            }
            else
            {
                this.CurrentObjectUnderModification = oDrawingObject;
                this.SetButtonKey(oDrawingObject);
                btnModify.Enabled = false;                
            }
            return;
        }

        #endregion

        #region enhDrawingArea_EventToolObjectSelectionChanged

        private void enhDrawingArea_EventToolObjectSelectionChanged(clsDrawObject oDrawingObject, bool bSelected)
        {
            // The cast is direct, with no null or type test, so this handler assumes every object
            // whose selection changes carries an SButton or a null Tag.
            this.CurrentButton = (SButton)oDrawingObject.Tag;

            return;
        }

        #endregion

        #region enhDrawingArea_EventToolObjectAdded

        /// <summary>
        /// Only objects with a null Tag, which are newly drawn and not yet linked to a button, are
        /// handled. Any earlier object under modification is removed, passing the new object along,
        /// and the new one takes its place with Modify disabled.
        /// </summary>
        private void enhDrawingArea_EventToolObjectAdded(clsDrawObject oDrawingObject)
        {
            if (oDrawingObject.Tag == null)
            {
                RemoveObjectUnderModification(oDrawingObject);

                this.CurrentObjectUnderModification = oDrawingObject;
                btnModify.Enabled = false;
                SetButtonUnknown(oDrawingObject);            
            }

            return;
        }

        #endregion

        #region enhDrawingArea_EventToolObjectAddSizing

        /// <summary>
        /// While the user sizes a new object, it becomes the object under modification and
        /// SetButton is called with it on every sizing event.
        /// </summary>
        private void enhDrawingArea_EventToolObjectAddSizing(clsDrawObject oDrawingObject)
        {            
            this.btnModify.Enabled = false;
            this.CurrentObjectUnderModification = oDrawingObject;
            SetButton(oDrawingObject);

            return;
        }

        #endregion

        #region enhDrawingArea_EventToolObjectAddSizedAdded

        /// <summary>
        /// Called once the added object has its final size, with the same handling as during
        /// sizing.
        /// </summary>
        private void enhDrawingArea_EventToolObjectAddSizedAdded(clsDrawObject oDrawingObject)
        {
            this.btnModify.Enabled = false;
            this.CurrentObjectUnderModification = oDrawingObject;            
            SetButton(oDrawingObject);

            return;
        }

        #endregion

        #region enhDrawingArea_EventToolObjectSizing

        /// <summary>
        /// Runs repeatedly while an existing object is resized, refreshing the key display; Modify
        /// is enabled only for objects linked to a button in oButtonList, and never disabled here.
        /// </summary>
        private void enhDrawingArea_EventToolObjectSizing(clsDrawObject oDrawingObject)
        {
            SetButtonKey(oDrawingObject);

            if (oDrawingObject.Tag != null && oDrawingObject.Tag is SButton && this.oButtonList.Contains((SButton)oDrawingObject.Tag))
            {
                this.btnModify.Enabled = true;
            }

            return;
        }

        #endregion

        #region enhDrawingArea_EventToolObjectSized

        /// <summary>
        /// At the end of a resize the object is reselected and its new geometry is written back
        /// through ModifyButtonOfButtonList. That write-back runs for any linked SButton, even one
        /// not in oButtonList, while Modify is enabled only for listed buttons.
        /// </summary>
        private void enhDrawingArea_EventToolObjectSized(clsDrawObject oDrawingObject)
        {
            SetButtonKey(oDrawingObject);

            this.enhDrawingArea.SelectObject(oDrawingObject);

            if (oDrawingObject.Tag != null && oDrawingObject.Tag is SButton)
            {
                ModifyButtonOfButtonList((SButton)oDrawingObject.Tag);
            }

            if (oDrawingObject.Tag != null && oDrawingObject.Tag is SButton 
                && this.oButtonList.Contains((SButton)oDrawingObject.Tag))
            {
                this.btnModify.Enabled = true;
            }

            return;
        }

        #endregion

        #region enhDrawingArea_EventToolObjectMoved

        /// <summary>
        /// Same flow as enhDrawingArea_EventToolObjectSized, run once a drag has finished.
        /// </summary>
        private void enhDrawingArea_EventToolObjectMoved(clsDrawObject oDrawingObject)
        {
            this.SetButtonKey(oDrawingObject);

            this.enhDrawingArea.SelectObject(oDrawingObject); 
            
            if (oDrawingObject.Tag != null && oDrawingObject.Tag is SButton)
            {
                ModifyButtonOfButtonList((SButton)oDrawingObject.Tag);
            }

            if (oDrawingObject.Tag != null && oDrawingObject.Tag is SButton
                && this.oButtonList.Contains((SButton)oDrawingObject.Tag))
            {
                this.btnModify.Enabled = true;
            }

            return;
        }

        #endregion

        #region enhDrawingArea_EventToolObjectMoving

        /// <summary>
        /// Runs while an object is being dragged and, unlike the Moved handler, writes nothing back
        /// to the button list.
        /// </summary>
        private void enhDrawingArea_EventToolObjectMoving(clsDrawObject oDrawingObject)
        {
            SetButtonKey(oDrawingObject);

            if (oDrawingObject.Tag != null && oDrawingObject.Tag is SButton
                && this.oButtonList.Contains((SButton)oDrawingObject.Tag))
            {
                this.btnModify.Enabled = true;
            }

            return;
        }

        #endregion

        #region LimitDrawingObjectPosToDrawingArea

        /// <summary>
        /// Each edge is checked in turn, so an object that starts past the left edge is first moved
        /// to 0 and then still checked against the right edge. For example, in an area 200 wide, an
        /// object 30 wide whose right edge is at 220 is moved so that its left edge is at 170.
        /// </summary>
        private void LimitDrawingObjectPosToDrawingArea (clsDrawObject oDrawingObject)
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

            return;
        }

        #endregion

        #region enhDrawingArea_EventToolObjectRemoved

        /// <summary>
        /// No action is taken when the drawing area reports that an object was removed.
        /// </summary>
        private void enhDrawingArea_EventToolObjectRemoved(clsDrawObject oDrawingObject)
        {
            return;
        }

        #endregion

        #region enhDrawingArea_EventToolObjectAllRemoved

        /// <summary>
        /// No action is taken when the drawing area reports that all objects were removed.
        /// </summary>
        private void enhDrawingArea_EventToolObjectAllRemoved()
        {
            return;
        }

        #endregion


  

        #region TestButtonParseAndBuild

        /// <summary>
        /// Parses a fixed byte image into a new SButtons, which replaces the form's oButtonList as
        /// a side effect, and then rebuilds a byte stream from it. Returns true only if parsing
        /// succeeds and the rebuilt bytes match the image.
        /// </summary>
        private bool TestButtonParseAndBuild()
        {
            bool bRet = false;

            //test
            InitListView();

            byte[] arTest = {
                    0xCA, 0x07, 0x04, 0x01, 0x07, 0x5B, 0x17, 0xD7, 0x05, 0x01, 0x17, 0x5B, 0x29, 0xD7, 0x06, 0x01, 0x29, 0x5B, 0x3C, 0xD7, 0x07, 0x01, 0x3C, 0x5B, 0x4C, 0xD7, 0x00, 0x01, 0xAD, 0x5B, 0xBD, 0xD7, 0x02, 0x01, 0xBD, 0x5B, 0xCD, 0xD7, 0x0A, 0x01, 0xE6, 0x5B, 0xF4, 0xD7, 0x00, 0x71, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 
                    0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 
                    0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xBA, 0xBE};

            this.oButtonList = new SButtons ();

            if (this.oButtonList.SetFromByteStream(arTest))
            {
                byte[] ar = this.oButtonList.GetByteStream();

                bRet = true;

                // Compares indices 0 through ar.Length - 2 against the same positions in the test
                // image and stops at the first difference.
                for (int i = 0; i < ar.Length-1; i++)
                {
                    if (arTest[i] != ar[i])
                    {
                        bRet = false;
                        break;                        
                    }
                        
                }
                
            }
            
            return bRet;
        }
        #endregion

        #region TestSaveLoadLPT

        /// <summary>
        /// Writes the current button list as a hex string to a fixed file path, reads it back and
        /// returns true when the two strings compare equal. A save that reports anything other than
        /// NoError, or any exception, gives false.
        /// </summary>
        private bool TestSaveLoadLPT()
        {
            bool bRet = false;
             
            string strTempLPTFileName = @"C:\temp\test.lpt";

            try
            {
                string strByteStream1 = clsConvert.convertBytesToHexString(this.oButtonList.GetByteStream());
                                
                if (SaveLPTParameterFile (strTempLPTFileName, strByteStream1) == enCommunicationErrors.NoError)
                {
                    string strByteStream2 = string.Empty;

                    LoadLPTParameterFile (strTempLPTFileName, ref strByteStream2);
                    clsConvert.convertHexStringToBytes(strByteStream2);

                    // String.Compare with two arguments is case-sensitive and culture-sensitive,
                    // and 0 means equal.
                    bRet = (string.Compare(strByteStream1, strByteStream2) == 0);
                }
                else
                {
                    bRet = false;
                }
            }
            catch (Exception)
            {
                bRet = false;
            }   

            return bRet;
        }
        #endregion

        #region parsertest button

        /// <summary>
        /// The result of the parse test is ignored; the list view is refilled from the button list
        /// that the test just replaced.
        /// </summary>
        private void btnTest_Click(object sender, EventArgs e)
        {
            this.TestButtonParseAndBuild();
            this.FillListView();

            return;
        }

        #endregion

        #region lpt loader test button

        /// <summary>
        /// The result of the save and load test is ignored, so the button gives no feedback.
        /// </summary>
        private void btnTest2_Click(object sender, EventArgs e)
        {
            this.TestSaveLoadLPT();
            return;
        }

        #endregion


        #region StringToBytes

        /// <summary>
        /// Converts the string of character data into its byte array equivalent.
        /// </summary>
        /// <param name="strInput">Valid bytes in hex (must be even number of chars): 
        /// "A1B2C3"</param>
        /// <returns>Byte array</returns>
        private byte[] StringToBytes(string strInput)
        {
            // NumBytes counts characters consumed and bytePos counts bytes written. With an odd
            // length such as "ABC", the array has one element, the loop runs once for "AB", and
            // the trailing "C" is ignored.
            int numBytes = 0, bytePos = 0;
            byte[] needleBytes = new byte[strInput.Length / 2];
            while (strInput.Length > numBytes + 1)
            {
                // A pair that is not valid hex makes Convert throw a FormatException, which is not
                // caught here.
                Int64 numVal = Convert.ToInt32(strInput.Substring(numBytes, 2), 16);
                needleBytes[bytePos] = Convert.ToByte(numVal);
                numBytes += 2;
                bytePos++;
            }

            return needleBytes;
        }

        #endregion

        #region BytesToString

        /// <summary>
        /// Convert the string of byte data into its hex character byte array equivalent.
        /// </summary>
        /// <param name="bytes_Input">byte array: A1B2C3</param>
        /// <returns>Hex string</returns>
        private string BytesToString(Byte[] bytes_Input)
        {
            string bytes_hex = "";

            // GetUpperBound(0) is -1 for an empty array, so the loop is skipped and the empty
            // string is returned.
            for (int ctr = 0; ctr <= bytes_Input.GetUpperBound(0); ctr++)
            {
                int int_Byte = int.Parse(bytes_Input[ctr].ToString());
                // Hex is written in upper case and padded to two digits, so 10 becomes "0A" and
                // 171 becomes "AB".
                bytes_hex += int_Byte.ToString("X").PadLeft(2, '0');
            }
            return bytes_hex;
        }
        #endregion

        #region StringToByteArrayASCIIEncoding

        byte[] StringToByteArrayASCIIEncoding(string str)
        {
            // Characters outside ASCII are replaced during encoding by ASCIIEncoding's fallback
            // character, which is a question mark.
            return new System.Text.ASCIIEncoding().GetBytes(str);
        }

        #endregion

        #region ByteArrayToStringASCIIEncoding

        string ByteArrayToStringASCIIEncoding(byte[] arr)
        {
            return new System.Text.ASCIIEncoding().GetString(arr);
        }

        #endregion

        #region ByteArrayToString

        /// <summary>
        /// Writes two lower-case hex digits per byte, so { 0x0A, 0xFF } gives "0aff"; the builder
        /// is sized to the exact output length.
        /// </summary>
        public static string ByteArrayToString(byte[] ba)
        {
            StringBuilder hex = new StringBuilder(ba.Length * 2);
            foreach (byte b in ba)
                hex.AppendFormat("{0:x2}", b);
            return hex.ToString();
        }
        #endregion

        #region ByteArrayToString 2

        public static string ByteArrayToString2(byte[] ba)
        {
            // BitConverter.ToString gives upper-case pairs joined by dashes, such as "0A-FF", and
            // removing the dashes gives "0AFF".
            return BitConverter.ToString(ba).Replace("-", "");
        }
        #endregion

        #region StringToByteArray 1

        /// <summary>
        /// The input must have an even length: for "ABC" the array has one slot, but the second
        /// pass calls Substring(2, 2) on a three-character string and throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public static byte[] StringToByteArray(string hex)
        {
            int numChrs = hex.Length;
            byte[] bytes = new byte[numChrs / 2];
            for (int i = 0; i < numChrs; i += 2)
                bytes[i / 2] = Convert.ToByte(hex.Substring(i, 2), 16);
            return bytes;
        }
        #endregion

        #region StringToByteArray 2

        /// <summary>
        /// Reads two characters at a time from a StringReader; because the count is length / 2, a
        /// trailing odd character is never read and no exception is raised for it.
        /// </summary>
        public static byte[] StringToByteArray2(string hex)
        {
            int numChrs = hex.Length / 2;
            byte[] bytes = new byte[numChrs];

            StringReader sr = new StringReader(hex);
            for (int i = 0; i < numChrs; i++)
                bytes[i] =
                  Convert.ToByte(new string(new char[2] { (char)sr.Read(), (char)sr.Read() }), 16);
            sr.Dispose();

            return bytes;
        }
        #endregion


        #region EnableAdvancedSettingsToolStripMenuItem_Click

        /// <summary>
        /// The four scan-time and threshold trackbars are enabled together only while the
        /// advanced-settings menu item is checked.
        /// </summary>
        private void EnableAdvancedSettingsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.etbMutScanTime.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
            this.etbMutTouchThresh.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
            this.etbSelfScanTime.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;
            this.etbSelfTouchThresh.Enabled = EnableAdvancedSettingsToolStripMenuItem.Checked;

            return;
        }

        #endregion

        #region etbSelfTouchThresh_EventValidUserInput

        /// <summary>
        /// The value is parsed from the trackbar's Text and not from strChangedValue. Text that is
        /// not a whole number from 0 to 255 makes byte.Parse throw, and the catch below leaves
        /// SelfTouchThresh unchanged.
        /// </summary>
        private void etbSelfTouchThresh_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                byte bSelfTouchThresh = byte.Parse(((EnhancedTrackbar)oTB).Text);
                this.oButtonList.SelfTouchThresh = bSelfTouchThresh;
            }
            catch (Exception)
            {
            }

            return;
        }

        #endregion

        #region etbSelfScanTime_EventValidUserInput

        /// <summary>
        /// Same pattern as the self touch threshold handler: a parse failure leaves SelfScanTime as
        /// it was.
        /// </summary>
        private void etbSelfScanTime_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                byte bSelfScanTime = byte.Parse(((EnhancedTrackbar)oTB).Text);
                this.oButtonList.SelfScanTime = bSelfScanTime;
            }
            catch (Exception)
            {
            }           

            return;
        }

        #endregion

        #region etbMutThresh_EventValidUserInput

        /// <summary>
        /// Same pattern: only a Text that parses as a byte reaches MutThresh.
        /// </summary>
        private void etbMutThresh_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                byte bMutThresh = byte.Parse(((EnhancedTrackbar)oTB).Text);
                this.oButtonList.MutThresh = bMutThresh;
            }
            catch (Exception)
            {
            }

            return;
        }

        #endregion

        #region etbMutScanTime_EventValidUserInput

        /// <summary>
        /// Same pattern: only a Text that parses as a byte reaches MutScanTime.
        /// </summary>
        private void etbMutScanTime_EventValidUserInput(object oTB, string strChangedValue, bool bExceedDataDefinition)
        {
            try
            {
                byte bMutScanTime = byte.Parse(((EnhancedTrackbar)oTB).Text);
                this.oButtonList.MutScanTime = bMutScanTime;
            }
            catch (Exception)
            {
            }

            return;
        }

        #endregion

        #region SDK change member length check

        /// <summary>
        /// Returns true when the current button list holds a key that the given handset type cannot
        /// use. For HSTOUCH_UD and HSTOUCH_IL this is any USER key; for HSCTOUCH_UD_WRK it is any
        /// PLUS, MINUS, EQUAL or MUTE key. Any other type, or an empty list, gives false.
        /// </summary>
        private bool CheckReinitButtonType(EnHSTouchType oEnHSTouchType)
        {
            Boolean blnRet = false;
            frmMain.EnKey oKey;
            switch (oEnHSTouchType)
            {
                case EnHSTouchType.HSTOUCH_UD:
                case EnHSTouchType.HSTOUCH_IL:
                    {
                        foreach (var item in this.oButtonList.GetAsList())
                        {
                            oKey = item.Key;
                            if (oKey == frmMain.EnKey.USER) { blnRet = true; }
                            if (blnRet == true)
                                break;
                        }
                        break;
                    }
                case EnHSTouchType.HSCTOUCH_UD_WRK:
                    {
                        foreach (var item in this.oButtonList.GetAsList())
                        {
                            oKey = item.Key;
                            // The break inside this inner switch only leaves the switch; the check
                            // that follows it is what stops the outer loop at the first match.
                            switch (oKey)
                            {
                                case frmMain.EnKey.PLUS:
                                case frmMain.EnKey.MINUS:
                                case frmMain.EnKey.EQUAL:
                                case frmMain.EnKey.MUTE:
                                    blnRet = true;
                                    break;
                            }
                            if (blnRet == true)
                                break;
                        }
                        break;
                    }
            }

            return blnRet;
            
            
        }
        #endregion

        #region SDK Button events

        /// <summary>
        /// The warning is shown only when the clicked radio button reports itself unchecked and the
        /// current list holds keys invalid for HSTOUCH_UD. Cancel leaves the layout as it is, while
        /// OK or no warning switches the layout, reinitializes the buttons and refreshes the list
        /// view.
        /// </summary>
        private void rbHSTouchUD_Click(object sender, EventArgs e)
        {
            RadioButton rbSender = (RadioButton)sender;

            Boolean blnRet = true;

            if (!rbSender.Checked && CheckReinitButtonType(EnHSTouchType.HSTOUCH_UD))
            {
                if (MessageBox.Show("Some buttons are invalid for this device type. OK to ignore warning!", "Do you want to switch?", 
                    MessageBoxButtons.OKCancel) == DialogResult.Cancel)
                {
                    blnRet = false;
                }
            }

            if (blnRet)
            {
                // The radio states and the layout must be set before ReinitButtonsForNewLayout,
                // and FillListView runs last so it shows the reinitialized buttons.
                SetCheckStatekRadioButtons(EnHSTouchType.HSTOUCH_UD);
                ReinitButtonsForNewLayout();
                this.FillListView();    
            }
          
           
        }

        /// <summary>
        /// Same flow as rbHSTouchUD_Click, with the validity check and layout for HSTOUCH_IL.
        /// </summary>
        private void rbHSTouchIL_Click(object sender, EventArgs e)
        {
            RadioButton rbSender = (RadioButton)sender;

            Boolean blnRet = true;

            if (!rbSender.Checked && CheckReinitButtonType(EnHSTouchType.HSTOUCH_IL))
            {
                if (MessageBox.Show("Some buttons are invalid for this device type. OK to ignore warning!", "Do you want to switch?",
                    MessageBoxButtons.OKCancel) == DialogResult.Cancel)
                {
                    blnRet = false;
                }
            }
                     
            if (blnRet)
            {
                SetCheckStatekRadioButtons(EnHSTouchType.HSTOUCH_IL);
                ReinitButtonsForNewLayout();
                this.FillListView();
            }
            
        }

        /// <summary>
        /// Same flow as rbHSTouchUD_Click, with the validity check and layout for HSCTOUCH_UD_WRK.
        /// </summary>
        private void rbHSCTouchUDWRK_Click(object sender, EventArgs e)
        {
            RadioButton rbSender = (RadioButton)sender;

            Boolean blnRet = true;

            if (!rbSender.Checked && CheckReinitButtonType(EnHSTouchType.HSCTOUCH_UD_WRK))
            {
                if (MessageBox.Show("Some buttons are invalid for this device type. OK to ignore warning!", "Do you want to switch?",
                    MessageBoxButtons.OKCancel) == DialogResult.Cancel)
                {
                    blnRet = false;
                }
            }       
            
            if (blnRet)
            {
                SetCheckStatekRadioButtons(EnHSTouchType.HSCTOUCH_UD_WRK);
                ReinitButtonsForNewLayout();
                this.FillListView();
            }
          
          
        }

        #endregion

        #region SDK radiobutton events

        /// <summary>
        /// Checked-state changes need no handling here; the matching Click handlers do the
        /// switching.
        /// </summary>
        private void rbHSTouchUD_CheckedChanged(object sender, EventArgs e)
        {
            return;
        }

        private void rbHSTouchIL_CheckedChanged(object sender, EventArgs e)
        {
            return;
        }

        private void rbHSCTouchUDWRK_CheckedChanged(object sender, EventArgs e)
        {
            return;
        }

        /// <summary>
        /// Checks exactly one of the three handset-type radio buttons, clears the other two and
        /// builds the matching layout.
        /// </summary>
        private void SetCheckStatekRadioButtons (EnHSTouchType oEnHSTouchType)
        {
            switch (oEnHSTouchType)
            {
                case EnHSTouchType.HSTOUCH_UD:
                    this.rbHSTouchUD.Checked = true;
                    this.rbHSTouchIL.Checked = false;
                    this.rbHSCTouchUDWRK.Checked = false;

                    this.InitHSTouchUDLayout();
                    break;
                case EnHSTouchType.HSTOUCH_IL:
                    this.rbHSTouchUD.Checked = false;
                    this.rbHSTouchIL.Checked = true;
                    this.rbHSCTouchUDWRK.Checked = false;

                    this.InitHSTouchILLayout();
                    break;
                case EnHSTouchType.HSCTOUCH_UD_WRK:
                    this.rbHSTouchUD.Checked = false;
                    this.rbHSTouchIL.Checked = false;
                    this.rbHSCTouchUDWRK.Checked = true;

                    this.InitHSCTouchUDWRKLayout();
                    break;
                // An unknown type falls back to the HSTOUCH_UD radio state and layout before the
                // error message is shown.
                default:
                    this.rbHSTouchUD.Checked = true;
                    this.rbHSTouchIL.Checked = false;
                    this.rbHSCTouchUDWRK.Checked = false;

                    this.InitHSTouchUDLayout();
                    MessageBox.Show("ERROR: Handset type not defined. Software is probably outdated.", "Internal ERROR", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    break;                    
            }

            return;
        }

        #endregion

    }
}
