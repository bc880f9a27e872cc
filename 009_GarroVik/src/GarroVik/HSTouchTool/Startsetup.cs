/*
 * Two helper classes open the main form as a modal dialog. One opens it from a method call,
 * optionally passing a COM port and a topmost flag. The other opens it from its constructor.
 */
using System.Windows.Forms;

namespace Garrovik.HSTouchTool
{
    //Executing start parameters
    //https://stackoverflow.com/questions/12970284/parameters-from-commandline-in-winforms

    class StartAssemblyViaMethod
    {
        public StartAssemblyViaMethod()
        {
        }

        public void StartMethod()
        {
            Garrovik.HSTouchTool.frmMain frmMain = new Garrovik.HSTouchTool.frmMain();
            frmMain.ShowDialog();
        }

        /// <summary>
        /// Sets the port, the topmost flag and IsStandaloneApp = false before ShowDialog, which
        /// blocks until the form closes.
        /// </summary>
        public void StartMethod(string sPort, bool bOnTop)
        {
            Garrovik.HSTouchTool.frmMain oHSTapp = new Garrovik.HSTouchTool.frmMain();
            oHSTapp.TopMost = bOnTop;
            oHSTapp.COMPort = sPort;
            oHSTapp.IsStandaloneApp = false;
            oHSTapp.ShowDialog();
        }
    }

    class StartAssemblyViaConstructor
    {
        public StartAssemblyViaConstructor()
        {
            Garrovik.HSTouchTool.frmMain frmMain = new Garrovik.HSTouchTool.frmMain();
            frmMain.ShowDialog();
        }
    }
}
