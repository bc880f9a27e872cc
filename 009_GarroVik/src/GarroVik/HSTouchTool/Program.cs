using System;
using System.Windows.Forms;


namespace GarroVik.HSTouchTool
{
    /// <summary>
    /// main class which encapsulates the complete functionality
    /// </summary>
    static class Program
    {       
        /// <summary>
        /// application entry point
        /// </summary>
        [STAThread]
        static void Main() 
        {           
            // Visual styles must be enabled before any control or form is created, or the controls
            // keep the classic look.
            Application.EnableVisualStyles(); 
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new FrmMain());
        }
    }
}
