/*
 * Drives FrmMain through reflection to load an Intel hex image and flash it onto a simulated
 * handset behind a simulated adapter, then checks the handset's flash and that it still answers a
 * parameter upload. The constructor builds the handset, the adapter on the port, and the form as a
 * host would, then waits for the form to set oControlbox. Without libptyserial in LD_PRELOAD the
 * constructor does nothing, and the test launches itself again in a child mono process that has it
 * preloaded. Field and Set reach private form members, and Pump keeps the message loop running
 * while the form's threads work.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
using ControlBoxSim;
using Xunit;

namespace GarroVik.HSTouchTool.Tests
{
    /// <summary>
    /// Flashing the handset's firmware through FrmMain's FlashTool menu, the form started as a host starts
    /// it: the image (Intel hex with a revision 6 app header naming the HS-Touch on a PIC18F46K22) is read
    /// as the open dialog hands it in, then Flash Firmware has 002's clsFlasher (device class
    /// DEVICE_CLASS_HS_TOUCHTOOL) send the handset (SimHsTouch) into its PIC bootloader on the adapter's
    /// HS bus and flash it. A runner without libptyserial.so preloaded runs the test again in one with it.
    /// </summary>
    public class FlashTests : IDisposable
    {
        private const string Port = "COM11";
        private static readonly string folder = Path.GetDirectoryName(typeof(FlashTests).Assembly.Location);
        /// <summary>
        /// The four ../ segments are resolved from the test assembly's folder, and GetFullPath
        /// collapses them into one absolute path.
        /// </summary>
        private static readonly string firmware = Path.GetFullPath(Path.Combine(folder, "../../../../stubs/ControlBoxSim/Example/firmware/app_pic_hstouch.hex"));
        /// <summary>
        /// An unset variable reads as empty, so it counts as not preloaded.
        /// </summary>
        private static readonly bool preloaded = (Environment.GetEnvironmentVariable("LD_PRELOAD") ?? "").Contains("libptyserial");
        private readonly SimUsb2LogicDrive adapter;
        private readonly SimHsTouch handset;
        private readonly FrmMain form;

        public FlashTests()
        {
            // In the parent runner every field stays null, which is why Dispose uses ?.
            // throughout.
            if (!preloaded) return;
            Directory.SetCurrentDirectory(folder);
            handset = new SimHsTouch();
            adapter = new SimUsb2LogicDrive(new SimControlBox[0], Port) { Handset = handset };
            form = new FrmMain();
            form.COMPort = Port;
            Set("COMPorts", new[] { Port });
            // Set goes through reflection because these members need not be public.
            Set("IsStandaloneApp", false);
            form.Show();
            // The loop ends when oControlbox is non-null or after 30 s. A timeout does not fail
            // here; the later asserts do.
            for (DateTime end = DateTime.Now.AddSeconds(30); Field("oControlbox") == null && DateTime.Now < end; ) Pump(50);
        }

        public void Dispose()
        {
            form?.Close();
            form?.Dispose();
            adapter?.Dispose();
        }

        private static bool RanInRunnerWithPtyShim([CallerMemberName] string test = null)
        {
            if (preloaded) return false;
            // The child runs the same runner executable (args[0]) on this assembly.
            // CallerMemberName supplies the method name, giving e.g. -method
            // GarroVik.HSTouchTool.Tests.FlashTests.FlashWritesTheFirmwareIntoTheHandset.
            var start = new ProcessStartInfo("mono", "\"" + Environment.GetCommandLineArgs()[0] + "\" \"" + typeof(FlashTests).Assembly.Location
                                                     + "\" -noshadow -method " + typeof(FlashTests).FullName + "." + test)
            {
                WorkingDirectory = folder,
                UseShellExecute = false,
                RedirectStandardOutput = true,
            };
            start.EnvironmentVariables["LD_PRELOAD"] = Path.Combine(folder, "libptyserial.so");
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process p = Process.Start(start))
            {
                // Output is read to the end before WaitForExit, so a full pipe cannot block the
                // child.
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                // Requiring "Total: 0" to be absent catches a -method filter that matched no test
                // and so reported zero failures.
                Assert.True(p.ExitCode == 0 && output.Contains("Failed: 0") && !output.Contains("Total: 0"), output);
            }
            // True tells the caller the child already ran the test, so its own body must be
            // skipped.
            return true;
        }

        private static void Pump(int ms)
        {
            // DoEvents every 10 ms lets updates that the form's threads marshal to this thread
            // run.
            for (DateTime end = DateTime.Now.AddMilliseconds(ms); DateTime.Now < end; Thread.Sleep(10)) Application.DoEvents();
        }

        private static MemberInfo Member(string name)
        {
            // First throws if FrmMain has no member of that name.
            return typeof(FrmMain).GetMember(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).First();
        }

        private object Field(string name)
        {
            MemberInfo m = Member(name);
            return m is FieldInfo f ? f.GetValue(form) : ((PropertyInfo)m).GetValue(form);
        }

        private void Set(string name, object value)
        {
            MemberInfo m = Member(name);
            if (m is FieldInfo f) f.SetValue(form, value); else ((PropertyInfo)m).SetValue(form, value);
        }

        private string Results()
        {
            // The fixed 300 ms pause gives the form time to write its result before lblResults is
            // read.
            Pump(300);
            return ((Control)Field("lblResults")).Text;
        }

        [Fact]
        public void FlashWritesTheFirmwareIntoTheHandset()
        {
            if (RanInRunnerWithPtyShim()) return;
            typeof(FrmMain).GetMethod("LoadAndParseHexImageFile", BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { typeof(string) }, null)
                           .Invoke(form, new object[] { firmware });
            Assert.Equal("Success", Results());
            ToolStripMenuItem recent = (ToolStripMenuItem)Field("FlashRecentFilesToolStripMenuItem");
            // Loading the image adds its file name to the recent-files menu.
            Assert.Contains(recent.DropDownItems.Cast<ToolStripItem>(), i => i.Text.Contains("app_pic_hstouch.hex"));

            typeof(FrmMain).GetMethod("FlashFirmwareToolStripMenuItem_Click", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { form, EventArgs.Empty });
            Assert.Equal("Finished Flashing Firmware Successfully!", Results());
            // the bootloader ran the application it was flashed with: 7 blocks of 64 bytes, the rest erased
            byte[] image = ((GarroVik.FlashTool.IHexFileParser)Field("oHexParser")).FlashData.FlashImageData;
            Assert.False(handset.Bootloader.Active);
            // The parser's image is compared with the handset's flash over the first 0xFC00 bytes
            // only.
            Assert.Equal(7, handset.Bootloader.PagesProgrammed);
            Assert.Equal(image.Take(0xFC00), handset.Bootloader.Flash.Take(0xFC00));
            // and the handset answers the tool again
            typeof(FrmMain).GetMethod("UploadMainSubMenuItem_Click", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { form, EventArgs.Empty });
            Assert.Equal("Finished Uploading Parameter Successfully!", Results());
        }
    }
}
