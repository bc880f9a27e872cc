using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
using ControlBoxSim;
using Xunit;

namespace GarroVik.HSTouchTool.Tests
{
    /// <summary>
    /// The tool started on its own (Program.Main: a plain FrmMain), on a PC where only the handset's
    /// USB2LOGICdrive adapter is plugged in (SIM_NO_LIN_ADAPTERS unplugs the simulated BabyLIN and LOGIClink):
    /// Init takes the user's preferred port from the settings, and with no port listed it is opened; the
    /// connection thread finds the handset there and the status bar shows it. Mono's SerialPort opens the
    /// pseudo-terminal only with libptyserial.so preloaded, so a runner without it runs the test in one with it.
    /// </summary>
    public class StandaloneStartTests : IDisposable
    {
        private const string Port = "COM8";
        private static readonly string folder = Path.GetDirectoryName(typeof(StandaloneStartTests).Assembly.Location);
        private static readonly bool preloaded = (Environment.GetEnvironmentVariable("LD_PRELOAD") ?? "").Contains("libptyserial");
        private readonly object settings = typeof(FrmMain).Assembly.GetType("GarroVik.HSTouchTool.Properties.Settings")
                                                          .GetProperty("Default").GetValue(null);
        private readonly string preferredBefore;
        private SimUsb2LogicDrive adapter;
        private FrmMain form;

        public StandaloneStartTests()
        {
            preferredBefore = Preferred;
        }

        public void Dispose()
        {
            form?.Close();
            form?.Dispose();
            adapter?.Dispose();
            Environment.SetEnvironmentVariable("SIM_NO_LIN_ADAPTERS", null);
            // closing saved the port in use as the preferred one
            Preferred = preferredBefore;
            settings.GetType().GetMethod("Save").Invoke(settings, null);
        }

        private string Preferred
        {
            get { return (string)settings.GetType().GetProperty("UserSettings_PreferredCOMPort").GetValue(settings); }
            set { settings.GetType().GetProperty("UserSettings_PreferredCOMPort").SetValue(settings, value); }
        }

        private static bool RanInRunnerWithPtyShim([CallerMemberName] string test = null)
        {
            if (preloaded) return false;
            var start = new ProcessStartInfo("mono", "\"" + Environment.GetCommandLineArgs()[0] + "\" \"" + typeof(StandaloneStartTests).Assembly.Location
                                                     + "\" -noshadow -method " + typeof(StandaloneStartTests).FullName + "." + test)
            {
                WorkingDirectory = folder,
                UseShellExecute = false,
                RedirectStandardOutput = true,
            };
            start.EnvironmentVariables["LD_PRELOAD"] = Path.Combine(folder, "libptyserial.so");
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process p = Process.Start(start))
            {
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                Assert.True(p.ExitCode == 0 && output.Contains("Failed: 0") && !output.Contains("Total: 0"), output);
            }
            return true;
        }

        private string StatusBar()
        {
            var label = (ToolStripItem)typeof(FrmMain).GetField("ToolStripStatusLabelControlbox", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(form);
            return label.Text;
        }

        [Fact]
        public void StartedOnItsOwnOpensThePreferredPortAndShowsTheHandset()
        {
            if (RanInRunnerWithPtyShim()) return;
            Directory.SetCurrentDirectory(folder);
            Environment.SetEnvironmentVariable("SIM_NO_LIN_ADAPTERS", "1");
            adapter = new SimUsb2LogicDrive(new SimControlBox[0], Port) { Handset = new SimHsTouch() };
            Preferred = Port;

            form = new FrmMain();
            form.Show();
            for (DateTime end = DateTime.Now.AddSeconds(30); !StatusBar().StartsWith("HSTOUCH") && DateTime.Now < end; Thread.Sleep(10))
                Application.DoEvents();

            Assert.Equal(Port, form.COMPort);
            Assert.Equal("HSTOUCH 1.7.2", StatusBar());
        }
    }
}
