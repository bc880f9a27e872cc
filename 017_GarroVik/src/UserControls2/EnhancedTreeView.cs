/*
 * A tree view that, once its native window exists, asks that window through a Win32 message to
 * turn on its own double-buffered drawing.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;


namespace GarroVik.UserControls2
{
    public class EnhancedTreeView : System.Windows.Forms.TreeView
    {
        #region Fields
        const int TVM_SETEXTENDEDSTYLE = 0x1100 + 44;
        const int TVM_GETEXTENDEDSTYLE = 0x1100 + 45;
        const int TVS_EX_DOUBLEBUFFER = 0x0004;
        #endregion

        #region API Functions
        [DllImport("user32.dll")]
        private static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wp, IntPtr lp);
        #endregion

        #region Methods
        protected override void OnHandleCreated(EventArgs e)
        {
            // The wParam is the mask of style bits to change and lParam holds their new values, so
            // passing the same flag in both sets only the double-buffer bit and leaves other
            // extended styles as they were.
            SendMessage(this.Handle, TVM_SETEXTENDEDSTYLE, (IntPtr)TVS_EX_DOUBLEBUFFER, (IntPtr)TVS_EX_DOUBLEBUFFER);
            // The style is set before the base call, so subscribers to HandleCreated already see
            // the double-buffered window.
            base.OnHandleCreated(e);
        }
        #endregion

        #region Component Designer generated code

        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
        #endregion Component Designer generated code

    }
}
