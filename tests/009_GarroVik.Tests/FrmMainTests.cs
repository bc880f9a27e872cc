/*
 * Drives the touch-panel editor form entirely through reflection. Each test gets a new shown form
 * and its own temp folder. It fills private designer controls by name, calls the form's private
 * click handlers and file functions, and reads back its private button lists and controls. The
 * tests cover writing a parameter file (a zip with a parameter.txt entry), clearing with the New
 * menu and reloading it, the validity checks for buttons, gesture areas and sensitivity values,
 * the button cap in TOUCH_UI mode, and reopening a file from the recent-files menu.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using GarroVik.HSTouchTool;
using Xunit;

namespace GarroVik.HSTouchTool.Tests
{
    /// <summary>
    /// Drives the editor the way the program does: the form is shown (its Load runs Init), then the
    /// designer fields are filled and the form's own handlers and file functions are called.
    /// </summary>
    public class FrmMainTests : IDisposable
    {
        private readonly FrmMain form;
        private readonly string dir;

        public FrmMainTests()
        {
            // A fresh GUID per test instance keeps saved files of different tests apart; Dispose
            // deletes the whole folder recursively.
            dir = Path.Combine(Path.GetTempPath(), "hstouch_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            form = new FrmMain();
            form.Show();
            // Processes the window messages queued by Show, so the form has finished loading
            // before a test touches its controls.
            Application.DoEvents();
        }

        public void Dispose()
        {
            // Close runs the form's closing handling first; Dispose then frees its window and
            // controls.
            form.Close();
            form.Dispose();
            Directory.Delete(dir, true);
        }

        private object Field(string name)
        {
            // Reaches private designer fields too; a misspelled name makes GetField return null,
            // so the test fails with a NullReferenceException here.
            return typeof(FrmMain).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(form);
        }

        private T Control<T>(string name) where T : class
        {
            return (T)Field(name);
        }

        private object Call(string name, params object[] args)
        {
            // Matches by name and argument count only, so among overloads with the same count the
            // first one reflection lists is used.
            MethodInfo m = typeof(FrmMain).GetMethods(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public)
                .First(x => x.Name == name && x.GetParameters().Length == args.Length);
            // An exception thrown inside the form's method arrives wrapped in a
            // TargetInvocationException.
            return m.Invoke(form, args);
        }

        private void Click(string handler)
        {
            // Handlers take (sender, EventArgs), so the form itself stands in as sender.
            Call(handler, form, EventArgs.Empty);
        }

        private void Text(string control, string value)
        {
            ((Control)Field(control)).Text = value;
        }

        /// <summary>
        /// Sets up the inputs the form reads when a button is added or checked, but does not add
        /// it; the corners go in as text, as a user would type them.
        /// </summary>
        private void DesignButton(EnKey key, int x1, int y1, int x2, int y2)
        {
            Control<ComboBox>("cmbFunctionSelector").SelectedItem = key;
            Text("etbTopLeftX1", x1.ToString());
            Text("etbTopLeftY1", y1.ToString());
            Text("etbBottomRightX2", x2.ToString());
            Text("etbBottomRightY2", y2.ToString());
        }

        private List<SButton> Buttons(string list)
        {
            // Both button lists share this base type, so the helper serves oButtonList as well as
            // oButtonList_DMUIC.
            return ((SButtonImageAbstract)Field(list)).GetButtonsAsList();
        }

        private static long Code(object enumValue)
        {
            // The file functions return an enum code; converting it to a number lets the tests
            // compare it with 0 whatever the enum's underlying type.
            return Convert.ToInt64(enumValue);
        }

        [Fact]
        public void TouchParameterFileRoundTrip()
        {
            DesignButton(EnKey.ONE, 10, 20, 60, 50);
            Click("BtnAdd_Click");
            // The corners are given reversed; the load check below expects them back as
            // 100,100,150,140, so they are stored with the smaller values first.
            DesignButton(EnKey.SLEEP, 150, 140, 100, 100);
            Click("BtnAdd_Click");
            Control<CheckBox>("cbAutoSleep10Min").Checked = true;
            Text("etbSelfTouchThresh", "33");
            Assert.Equal(2, Buttons("oButtonList").Count);

            string path = Path.Combine(dir, "panel.lpt");
            // A result code of 0 counts as success; the file written is a zip archive.
            Assert.Equal(0, Code(Call("WriteParameterFile", path)));
            using (ZipArchive zip = ZipFile.OpenRead(path))
            using (StreamReader text = new StreamReader(zip.GetEntry("parameter.txt").Open()))
            {
                // The device family was never changed in this test, so the file records family 0.
                Assert.Contains("DeviceFamily=0", text.ReadToEnd());
            }

            // Clearing first proves that everything checked afterwards came from the file.
            Click("NewMainMenuItem_Click");
            Assert.Empty(Buttons("oButtonList"));

            Assert.Equal(0, Code(Call("LoadParameterFile", path)));
            List<SButton> loaded = Buttons("oButtonList");
            Assert.Equal(2, loaded.Count);
            SButton sleep = loaded.Single(b => b.Key == EnKey.SLEEP);
            Assert.Equal(new byte[] { 100, 100, 150, 140 }, new[] { sleep.X1, sleep.Y1, sleep.X2, sleep.Y2 });
            Assert.True(Control<CheckBox>("cbAutoSleep10Min").Checked);
            Assert.Equal("33", Control<Control>("etbSelfTouchThresh").Text);
            // The list view is rebuilt from the loaded buttons, one row each.
            Assert.Equal(2, Control<ListView>("lvButtonList").Items.Count);
        }

        [Fact]
        public void TouchUIParameterFileKeepsGestureAreasAndTimeouts()
        {
            // Switching to TOUCH_UI; the pump lets the selection change take effect, after which
            // buttons land in oButtonList_DMUIC.
            Control<ToolStripComboBox>("cmbHSType").SelectedItem = EnDeviceFamily.TOUCH_UI;
            Application.DoEvents();
            DesignButton(EnKey.ARROW_UP, 5, 5, 40, 40);
            Click("BtnAdd_Click");
            Text("etbGestureAreaTopLeftX1", "10");
            Text("etbGestureAreaTopLeftY1", "60");
            Text("etbGestureAreaBottomRightX2", "200");
            Text("etbGestureAreaBottomRightY2", "90");
            Text("etbGestureAreaMinimalNumberOfSamples", "5");
            Text("etbGestureAreaFinishTimeout10ms", "30");
            Text("etbGestureAreaRequiredTotalDistance", "40");
            Text("etbGestureAreaMaxChangeBetweenMeasurements", "8");
            // The eight gesture fields are compared below in the same order they were typed.
            Click("btnGestureAreaAdd_Click");
            Text("etbActivityTimeoutSHOWING_UI", "1234");

            string path = Path.Combine(dir, "ui.lpt");
            Assert.Equal(0, Code(Call("WriteParameterFile", path)));
            Click("NewMainMenuItem_Click");
            Assert.Equal(0, Code(Call("LoadParameterFile", path)));

            Assert.Single(Buttons("oButtonList_DMUIC"));
            SGestureArea gesture = ((List<SGestureArea>)Field("lstGestureAreaList")).Single();
            Assert.Equal(new byte[] { 10, 60, 200, 90, 5, 30, 40, 8 },
                         new[] { gesture.X1, gesture.Y1, gesture.X2, gesture.Y2, gesture.MinimalNumOfSamples, gesture.FinishTimeoutInMs, gesture.RequiredTotalDistance, gesture.MaxChangeBetweenMeasurements });
            // The form may show the timeout with the culture's group separator, e.g. "1,234", so
            // the separator is removed before comparing.
            Assert.Equal("1234", Control<Control>("etbActivityTimeoutSHOWING_UI").Text.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, ""));
        }

        [Fact]
        public void ButtonAndGestureRulesOnThePanel()
        {
            // A width and height of 2 (10 to 12) is still accepted, while the next case with width
            // 1 is not.
            DesignButton(EnKey.ONE, 10, 10, 12, 12);
            Assert.True((bool)Call("CheckButtonValidity"));
            DesignButton(EnKey.ONE, 10, 10, 11, 40);     // one pixel wide
            Assert.False((bool)Call("CheckButtonValidity"));
            DesignButton(EnKey.ONE, 10, 10, 256, 40);    // beyond the 0..255 panel
            Assert.False((bool)Call("CheckButtonValidity"));
            DesignButton(EnKey.UNKNOWN, 10, 10, 60, 40); // no function chosen
            Assert.False((bool)Call("CheckButtonValidity"));

            Text("etbGestureAreaTopLeftX1", "0");
            Text("etbGestureAreaTopLeftY1", "0");
            // A gesture area 1 wide is rejected; widening it to 2 below makes it valid.
            Text("etbGestureAreaBottomRightX2", "1");
            Text("etbGestureAreaBottomRightY2", "50");
            Assert.False((bool)Call("CheckGestureValidity"));
            Text("etbGestureAreaBottomRightX2", "2");
            Assert.True((bool)Call("CheckGestureValidity"));
        }

        [Fact]
        public void TouchUIKeepsAtMostSixteenButtons()
        {
            Control<ToolStripComboBox>("cmbHSType").SelectedItem = EnDeviceFamily.TOUCH_UI;
            Application.DoEvents();
            // closes the message box that refuses a button
            var shut = new Timer { Interval = 200 };
            // A refused add shows a modal message box, and its message loop keeps this UI-thread
            // timer ticking. The tick closes every open form except the editor, so the loop can go
            // on.
            shut.Tick += (o, e) => { foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != form).ToList()) f.Close(); };
            shut.Start();
            for (int i = 0; i < 17; i++)
            {
                // Buttons step 10 pixels apart and are 5 wide (the last spans 160 to 165), so each
                // one is valid and only the count limit can refuse the 17th.
                DesignButton(EnKey.ARROW_UP, 10 * i, 10, 10 * i + 5, 40);
                Click("BtnAdd_Click");
            }
            shut.Stop();
            // Of 17 attempts, exactly 16 are kept.
            Assert.Equal(16, Buttons("oButtonList_DMUIC").Count);
        }

        [Fact]
        public void SensitivityValueOutsideItsRangeIsRejected()
        {
            // The upper boundary pair: 64 passes and 65 fails.
            Text("etbSelfScanTime", "64");
            Assert.True((bool)Call("CheckSensitivityParameter"));
            Text("etbSelfScanTime", "65");   // the self-capacitance scan time goes up to 64
            Assert.False((bool)Call("CheckSensitivityParameter"));
        }

        [Fact]
        public void SavedFileGoesIntoTheRecentFilesMenu()
        {
            DesignButton(EnKey.TWO, 10, 20, 60, 50);
            Click("BtnAdd_Click");
            string path = Path.Combine(dir, "recent.lpt");
            Assert.Equal(0, Code(Call("WriteParameterFile", path)));

            ToolStripMenuItem recent = Control<ToolStripMenuItem>("RecentFilesSubMenuItem");
            // Saving added an entry whose text contains the file name.
            ToolStripItem item = recent.DropDownItems.Cast<ToolStripItem>().First(i => i.Text.Contains("recent.lpt"));
            Click("NewMainMenuItem_Click");
            // PerformClick raises the entry's Click, which reloads the file into the list just
            // emptied by New.
            item.PerformClick();
            Assert.Single(Buttons("oButtonList"));
        }
    }
}
