/*
 * Adjusts the designer after the touch device type changes. Buttons whose keys the new type does
 * not accept get the key UNKNOWN, then every button is redrawn in the object panel and the
 * selection and button designer are cleared. A static helper brings a form to the foreground, and
 * Dispose releases the designer components.
 */
using Garrovik.Communication;
using System;
using System.Collections.Generic;
using Garrovik.Tools;
using System.Windows.Forms;

namespace Garrovik.HSTouchTool
{
    public partial class frmMain : UserControls.clsDPIAwarenessForm, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.IForm
    {
        /// <summary>
        /// Wird aufgerufen, wenn sich der Touch-Typ geändert hat
        /// </summary>
        private void ReinitButtonsForNewLayout()
        {
            //Falls es im neuem Layout Tasten gibt, die jedoch nicht im neuem Layout
            //registriert sind
            { 
                List<SButton> newButtons = new List<SButton>();
                // Device types other than these three collect nothing, so no key is reset.
                switch (this.oButtonList.DeviceType)
                {
                    case EnHSTouchType.HSTOUCH10:
                    case EnHSTouchType.HSTOUCH13:
                        foreach (SButton button in oButtonList.GetAsList())
                        {
                            EnKey key = button.Key;
                            if (key == EnKey.USER)
                                newButtons.Add(button);
                        }
                        break;
                    case EnHSTouchType.HSCTOUCH_UD_WRK:
                        foreach (SButton button in oButtonList.GetAsList())
                        {
                            EnKey key = button.Key;
                            // The range test relies on the numeric order of the EnKey values from
                            // KEY_SAMMEL through KEY_SLEEP.
                            if ((key >= EnKey.KEY_SAMMEL && key <= EnKey.KEY_SLEEP))
                                newButtons.Add(button);
                        }
                        break;
                }   

                if (newButtons.Count > 0)
                {
                    // Keys change only after the scan, so Modify is never called while the button
                    // list is being walked.
                    foreach (SButton oldButton in newButtons)
                    {
                        // The replacement is a clone with only its key set to UNKNOWN, so the
                        // button keeps all its other properties.
                        SButton newButton = (SButton)oldButton.Clone();
                        newButton.Key = EnKey.UNKNOWN;
                        this.oButtonList.Modify(oldButton, newButton);
                    }
                }
            }


            //Alle Buttons neu setzen
            {
                foreach (SButton button in oButtonList.GetAsList())
                {
                    // Passing the same button as old and new refreshes each panel entry with its
                    // current data.
                    this.ModifyObjectPanel(button, button);
                }
            }

            //Alle Buttons wieder deselektieren
            this.UnSelectAllObjectsPanel();
            this.ClearButtonDesigner();
        }

        private static void SetForegroundWindowEx(Form window, bool bTopMost)
        {
            IntPtr thisPtr = window.Handle;
            IntPtr activeWindowHandle = GetForegroundWindow();
            IntPtr activeThreadId = GetWindowThreadProcessId(activeWindowHandle, IntPtr.Zero);
            IntPtr thisThreadId = GetWindowThreadProcessId(thisPtr, IntPtr.Zero);

            if (bTopMost)
                window.TopMost = true;

            // When both windows belong to one thread, SetForegroundWindow is called directly
            // without joining input.
            if (activeThreadId == thisThreadId)
            {
                SetForegroundWindow(thisPtr);
                return;
            }
            // Windows normally lets only the thread that owns the foreground window change it, so
            // the two threads share input just for the call and are detached right after.
            AttachThreadInput(thisThreadId, activeThreadId, true);
            SetForegroundWindow(thisPtr);
            AttachThreadInput(thisThreadId, activeThreadId, false);
        }

        #region Methoden

        protected override void Dispose(bool disposing)
        {
            // The components container is disposed only on an explicit dispose, while the base
            // class is always called.
            if (disposing && ((this.components != null)))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion
    }
}
