/*
 * Interface for handling a Windows Forms message, with a ref flag to mark it handled.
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
