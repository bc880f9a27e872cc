using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
using ControlBoxSim;
using GarroVik.HSTouchTool;
using Xunit;

namespace GarroVik.HSTouchTool.Tests
{
    /// <summary>
    /// Read, write and verify of the handset's parameters through FrmMain's own menu handlers, the form
    /// started as a host starts it (StartAssemblyViaMethod: port and port list handed in). The handset is
    /// the stand-in's HS-Touch (SimHsTouch) on the HS bus of a simulated USB2LOGICdrive adapter on a
    /// pseudo-terminal linked as COM9 in the test folder. Mono's SerialPort opens a pseudo-terminal only
    /// with libptyserial.so preloaded, so a runner without it runs each test again in a runner with it.
    /// </summary>
    public class HandsetTests : IDisposable
    {
        private const string Port = "COM9";
        private static readonly string folder = Path.GetDirectoryName(typeof(HandsetTests).Assembly.Location);
        private static readonly bool preloaded = (Environment.GetEnvironmentVariable("LD_PRELOAD") ?? "").Contains("libptyserial");
        private readonly SimUsb2LogicDrive adapter;
        private readonly SimHsTouch handset;
        private readonly FrmMain form;

        public HandsetTests()
        {
            if (!preloaded) return;
            Directory.SetCurrentDirectory(folder);
            handset = new SimHsTouch();
            adapter = new SimUsb2LogicDrive(new SimControlBox[0], Port) { Handset = handset };
            form = new FrmMain();
            form.COMPort = Port;
            Set("COMPorts", new[] { Port });
            Set("IsStandaloneApp", false);
            form.Show();
            // the connection thread finds the adapter, then the handset on its HS bus
            for (DateTime end = DateTime.Now.AddSeconds(30); Field("oControlbox") == null && DateTime.Now < end; ) Pump(50);
        }

        public void Dispose()
        {
            form?.Close();
            form?.Dispose();
            adapter?.Dispose();
        }

        /// <summary>Outside a runner with the modem-line stand-in: runs the test in one that has it and takes its result.</summary>
        private static bool RanInRunnerWithPtyShim([CallerMemberName] string test = null)
        {
            if (preloaded) return false;
            var start = new ProcessStartInfo("mono", "\"" + Environment.GetCommandLineArgs()[0] + "\" \"" + typeof(HandsetTests).Assembly.Location
                                                     + "\" -noshadow -method " + typeof(HandsetTests).FullName + "." + test)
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

        private static void Pump(int ms)
        {
            for (DateTime end = DateTime.Now.AddMilliseconds(ms); DateTime.Now < end; Thread.Sleep(10)) Application.DoEvents();
        }

        private static MemberInfo Member(string name)
        {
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

        /// <summary>A menu handler as the menu calls it; returns the result line the form shows.</summary>
        private string Menu(string handler)
        {
            typeof(FrmMain).GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { form, EventArgs.Empty });
            Pump(300);
            return ((Control)Field("lblResults")).Text;
        }

        private void Text(string control, string value)
        {
            ((Control)Field(control)).Text = value;
        }

        private List<SButton> Buttons()
        {
            return ((SButtonImageAbstract)Field("oButtonList")).GetButtonsAsList();
        }

        private void AddButton(EnKey key, int x1, int y1, int x2, int y2)
        {
            ((ComboBox)Field("cmbFunctionSelector")).SelectedItem = key;
            Text("etbTopLeftX1", x1.ToString());
            Text("etbTopLeftY1", y1.ToString());
            Text("etbBottomRightX2", x2.ToString());
            Text("etbBottomRightY2", y2.ToString());
            Menu("BtnAdd_Click");
        }

        [Fact]
        public void UploadReadsTheLayoutFromTheHandset()
        {
            if (RanInRunnerWithPtyShim()) return;
            Assert.Equal("Finished Uploading Parameter Successfully!", Menu("UploadMainSubMenuItem_Click"));
            List<SButton> buttons = Buttons();
            Assert.Equal(new[] { EnKey.ARROW_UP, EnKey.ARROW_DOWN }, buttons.Select(b => b.Key).ToArray());
            SButton down = buttons[1];
            Assert.Equal(new byte[] { 135, 20, 235, 100 }, new[] { down.X1, down.Y1, down.X2, down.Y2 });
        }

        [Fact]
        public void DownloadWritesTheDesignedLayoutIntoTheHandset()
        {
            if (RanInRunnerWithPtyShim()) return;
            AddButton(EnKey.ONE, 10, 20, 60, 50);
            Text("etbSelfTouchThresh", "33");
            Assert.Equal("Finished Downloading Parameter Successfully!", Menu("DownloadMainSubMenuItem_Click"));
            byte[] image = ((SButtonImageAbstract)Field("oButtonList")).GetByteStream();
            Assert.Equal(image, handset.Memory.Take(image.Length));
            Assert.Equal(new byte[] { 0xCA, 1, (byte)EnKey.ONE, 1, 10, 20, 60, 50 }, handset.Memory.Take(8));
            Assert.Equal(33, handset.Memory[9]);
        }

        [Fact]
        public void VerifyMatchesTheHandsetAndFindsAButtonItLacks()
        {
            if (RanInRunnerWithPtyShim()) return;
            Menu("UploadMainSubMenuItem_Click");
            Assert.Equal("Finished Verifying Parameter Successfully!", Menu("VerifyStripMenuItem_Click"));
            AddButton(EnKey.SLEEP, 40, 130, 110, 200);
            Assert.Equal("Error: CONTROLBOX_VERIFY_ERROR", Menu("VerifyStripMenuItem_Click"));
        }
    }
}
