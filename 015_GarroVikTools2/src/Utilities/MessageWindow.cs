using GarroVik.Tools2.Utilities.USBClassLibrary;
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GarroVik.Tools2.Utilities
{
    /// <summary>
    ///  DeviceWindow for processing messages without a designed form.
    /// </summary>
    public class MessageWindow : Form
    {
        /// <summary>
        /// Creates a message-only window.
        /// </summary>
        public MessageWindow() { var h = this.Handle; }
        /// <summary>
        /// Reading Handle forces the window handle to be created now. That runs OnHandleCreated,
        /// which makes this a message-only window before the handler is stored.
        /// </summary>
        public MessageWindow(IProcessWindowsMessage oWindowsMessageHander)
        {
            var h = this.Handle;

            this.oWindowsMessageHandler = oWindowsMessageHander;

            // make the window minimal size and location (actually invisible since we are setting it as a message-only window
            Size = new Size(1, 1);
            // These settings keep the form out of view and off the taskbar, in addition to the
            // message-only parent.
            Location = new Point(-10000, -10000);
            Visible = false;
            ShowInTaskbar = false;
        }

        private IProcessWindowsMessage oWindowsMessageHandler;

        /// <summary>Override to convert this window to a Message Only Window</summary>
        protected override void OnHandleCreated(EventArgs e)
        {
            // The base handler runs first so the handle is fully set up before the parent is
            // changed.
            base.OnHandleCreated(e);
            // Make this a message-only window. This window will not be visible 
            // and will receive only messages.
            // see http://msdn.microsoft.com/en-us/library/ms632599%28VS.85%29.aspx#message_only
            this.ChangeToMessageOnlyWindow();
        }

        /// <summary> Convert this window to a message-only Window </summary>
        /// <remarks> See http://msdn.microsoft.com/en-us/library/ms632599%28VS.85%29.aspx#message_only </remarks>
        private void ChangeToMessageOnlyWindow()
        {
            // Place the window at HWND_MESSAGE. This window will be message only
            IntPtr HWND_MESSAGE = new IntPtr(-3);
            // HWND_MESSAGE (-3) is the Win32 parent value for message-only windows. Such windows
            // receive sent messages but are never shown or enumerated.
            SetParent(Handle, HWND_MESSAGE);
        }

        /// <summary>
        /// Passes each received message to the message handler and then
        /// to the default window procedure.
        /// </summary>
        /// <param name="m"></param>
        protected override void WndProc(ref Message m)
        {
            var handled = false;
            if (oWindowsMessageHandler != null )
            {
                // The handler sees each message before default processing. The handled flag it
                // sets is not read afterwards.
                oWindowsMessageHandler.ProcessWindowsMessage(m, m.Msg, m.WParam, m.LParam, ref handled);
            }

            // Default processing always runs, whether or not the handler marked the message as
            // handled.
            base.WndProc(ref m);
        }

        [DllImport("user32.dll", EntryPoint = "SetParent")]
        extern static IntPtr SetParent(IntPtr hWndChild, IntPtr hWndNewParent);
    }
}
