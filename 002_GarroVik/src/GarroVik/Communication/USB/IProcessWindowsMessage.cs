/*
 * Receives a Windows Forms Message with its fields and a ref handled flag the implementer can set.
 */
using System;
using System.Windows.Forms;

namespace GarroVik.Communication.USB
{
    public interface IProcessWindowsMessage
    {
        void ProcessWindowsMessage(Message m, int msg, IntPtr wParam, IntPtr lParam, ref bool handled);
    }
}
