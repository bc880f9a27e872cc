/*
 * Starts the main form either as a standalone application through Main or, for a host, modally
 * through the constructor or a StartMethod overload. The overloads with parameters configure the
 * form and mark it as not standalone before showing it.
 */
using System;
using System.Windows.Forms;

namespace GarroVik.HSTouchTool
{
    static class Program
    {
        /// <summary>
        /// Der Haupteinstiegspunkt für die Anwendung.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            // This must run before the first window is created, or Windows Forms throws.
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new FrmMain());
        }
    }

    class StartAssemblyViaConstructor
    {
        public StartAssemblyViaConstructor()
        {
            // ShowDialog blocks, so constructing this object returns only after the form closes.
            new FrmMain().ShowDialog();
        }
    }

    class StartAssemblyViaMethod
    {
        public StartAssemblyViaMethod()
        {
        }

        public void StartMethod()
        {
            new FrmMain().ShowDialog();
        }
        public void StartMethod(string sPort, string[] ports, bool bOnTop)
        {
            FrmMain f = new FrmMain();
            // These are set before ShowDialog so the values are in place when the form opens.
            f.TopMost = bOnTop;
            f.COMPort = sPort;
            f.COMPorts = ports;
            f.IsStandaloneApp = false;
            f.ShowDialog();
        }
        public void StartMethod(string sPort, bool bOnTop)
        {
            FrmMain f = new FrmMain();
            f.TopMost = bOnTop;
            f.COMPort = sPort;
            f.IsStandaloneApp = false;
            f.ShowDialog();
        }
    }
}
