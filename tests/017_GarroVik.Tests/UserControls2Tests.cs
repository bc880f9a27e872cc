/*
 * Shows the GarroVik.UserControls2 controls on real forms and checks what a user would see. It
 * covers rows filtered by a search, hint text painted in GrayText and read back from the screen,
 * and tab colours drawn into a bitmap. It also checks trace output reaching a file or a text box.
 * Several facts depend on keyboard focus, pixels on screen and the static Trace.Listeners
 * collection. Parallel runs are turned off for the assembly so that two facts cannot cover each
 * other's windows or pick up each other's trace lines.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using GarroVik.Tools2.UserControls;
using GarroVik.UserControls2;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GarroVik.UserControls2.Tests
{
    /// <summary>
    /// The controls of GarroVik.UserControls2: searching a grid, the hint text box, the owner-drawn
    /// tab control, the split check button and the trace listeners.
    /// </summary>
    public class UserControls2Tests
    {
        /// <summary>
        /// Walks the control tree depth first and yields a match before its own children, so
        /// controls created inside a composite control are found too.
        /// </summary>
        private static IEnumerable<T> FindAll<T>(Control parent) where T : Control
        {
            foreach (Control c in parent.Controls)
            {
                if (c is T t) yield return t;
                foreach (T inner in FindAll<T>(c)) yield return inner;
            }
        }

        private static bool Near(Color a, Color b)
        {
            // Each channel may differ by up to 39 and still count as near, so small shading
            // differences do not make two colours different.
            return Math.Abs(a.R - b.R) < 40 && Math.Abs(a.G - b.G) < 40 && Math.Abs(a.B - b.B) < 40;
        }

        [Fact]
        public void SearchGridShowsOnlyMatchingRowsAndAllAgainWhenCleared()
        {
            using (Form f = new Form())
            {
                // Without the new-row line, the grid holds exactly the three rows added below.
                EnhancedSearchDataGridView grid = new EnhancedSearchDataGridView { AllowUserToAddRows = false };
                f.Controls.Add(grid);
                grid.Columns.Add("Port", "Port");
                grid.Columns.Add("Device", "Device");
                grid.Rows.Add("COM1", "Control box");
                grid.Rows.Add("COM3", "Handset");
                grid.Rows.Add("COM4", "HANDSET touch");
                f.Show();

                EnhancedHintTextBox tbSearch = FindAll<EnhancedHintTextBox>(grid).Single();
                // Each column check box is named after its column, so "Device" picks the box of
                // the second column.
                List<CheckBox> columnBoxes = FindAll<CheckBox>(grid).Where(cb => cb.Name == "Device").ToList();
                tbSearch.Text = "handset";
                // Choosing the column to search in starts the search.
                columnBoxes.Single().Checked = false;
                // Unchecking and then checking again raises CheckedChanged whatever the box's
                // starting state was, so the search runs with Device chosen.
                columnBoxes.Single().Checked = true;

                // The match ignores case: "handset" hides COM1 and keeps "Handset" and "HANDSET
                // touch".
                Assert.Equal(new[] { false, true, true }, grid.Rows.Cast<DataGridViewRow>().Select(r => r.Visible));

                tbSearch.Text = "";
                // An empty search text makes every row visible again.
                Assert.All(grid.Rows.Cast<DataGridViewRow>(), r => Assert.True(r.Visible));
            }
        }

        /// <summary>
        /// Counts the pixels in the control's screen area that exactly match GrayText, the colour
        /// the hint is expected in.
        /// </summary>
        private static int HintPixelsOnScreen(Control c)
        {
            // Refresh paints at once, and DoEvents handles the rest of the queue before the screen
            // is copied.
            c.Refresh();
            Application.DoEvents();
            using (Bitmap bmp = new Bitmap(c.Width, c.Height))
            {
                using (Graphics g = Graphics.FromImage(bmp))
                    g.CopyFromScreen(c.PointToScreen(Point.Empty), Point.Empty, c.Size);
                int n = 0;
                for (int x = 0; x < bmp.Width; x++)
                    for (int y = 0; y < bmp.Height; y++)
                    {
                        Color p = bmp.GetPixel(x, y);
                        if (p.ToArgb() == SystemColors.GrayText.ToArgb()) n++;
                    }
                return n;
            }
        }

        [Fact]
        public void HintShowsOnlyWhileTheBoxIsEmptyAndNotFocused()
        {
            // A manual start position keeps the form at a known place on screen for the capture.
            using (Form f = new Form { StartPosition = FormStartPosition.Manual, Location = new Point(10, 10) })
            {
                EnhancedHintTextBox tb = new EnhancedHintTextBox { _HintText = "Input search text", Width = 150 };
                Button other = new Button { Top = 40 };
                f.Controls.Add(tb);
                f.Controls.Add(other);
                f.Show();
                // The box must not hold the focus, because the hint is hidden while the user is in
                // it.
                other.Focus();

                Assert.True(HintPixelsOnScreen(tb) > 0);
                // The hint is only drawn, so Text stays empty.
                Assert.Equal("", tb.Text);
                tb.Text = "COM3";
                Assert.Equal(0, HintPixelsOnScreen(tb));
                tb.Text = "";
                Assert.True(HintPixelsOnScreen(tb) > 0);
                // The user is in the box: no hint.
                tb.Focus();
                Assert.Equal(0, HintPixelsOnScreen(tb));
            }
        }

        [Fact]
        public void TabControlPaintsSelectedTabInItsColour()
        {
            using (Form f = new Form { Size = new Size(400, 300) })
            {
                EnhancedTabControl tc = new EnhancedTabControl { Size = new Size(300, 200) };
                tc.TabPages.Add("Parameter");
                tc.TabPages.Add("Gestures");
                f.Controls.Add(tc);
                f.Show();
                tc.SelectedIndex = 1;
                using (Bitmap bmp = new Bitmap(tc.Width, tc.Height))
                {
                    // DrawToBitmap renders the owner drawing into memory, so this check does not
                    // depend on what is on screen.
                    tc.DrawToBitmap(bmp, new Rectangle(0, 0, tc.Width, tc.Height));
                    Rectangle r1 = tc.GetTabRect(1);
                    Rectangle r0 = tc.GetTabRect(0);
                    // Samples a point 4 pixels inside the lower left corner of each tab header.
                    Color selected = bmp.GetPixel(r1.X + 4, r1.Bottom - 4);
                    Color other = bmp.GetPixel(r0.X + 4, r0.Bottom - 4);
                    // If the check fails, the message shows both colours.
                    Assert.False(Near(selected, other), selected + " / " + other);
                }
            }
        }

        [Fact]
        public void SplitCheckButtonTogglesOnClick()
        {
            // The button is used without a form, and PerformButtonClick clicks its button part
            // directly.
            EnhancedToolStripSplitCheckButton bt = new EnhancedToolStripSplitCheckButton { CheckOnClick = true };
            int changes = 0;
            bt.OnCheckChanged += (s, e) => changes++;
            bt.PerformButtonClick();
            Assert.True(bt.Checked);
            bt.PerformButtonClick();
            Assert.False(bt.Checked);
            // Each toggle raises OnCheckChanged once.
            Assert.Equal(2, changes);

            bt.CheckOnClick = false;
            bt.PerformButtonClick();
            // With CheckOnClick off, a click leaves the state unchanged.
            Assert.False(bt.Checked);
        }

        [Fact]
        public void FileSelectionDialogIsAcceptedWithItsOkButton()
        {
            List<string> files = new List<string> { "parameter.lpt", "images.lpt" };
            using (FileSelectionDialog dlg = new FileSelectionDialog("File Selection Dialog", "Select file to open", "params.zip", files,
                MessageBoxIcon.None, MessageBoxButtons.OKCancel, FileSelectionDialog.UserDefaultButtonEnum.Button1))
            {
                // Show is used instead of ShowDialog so the call does not block and the test can
                // click the OK button itself.
                dlg.Show();
                FindAll<Button>(dlg).First(b => b.Text == "OK").PerformClick();
                Assert.Equal(DialogResult.OK, dlg.DialogResult);
                // No file is picked by hand, so this is the entry the dialog preselects from the
                // list.
                Assert.Equal("images.lpt", dlg.SelectedFile);
            }
        }

        [Fact]
        public void FileTraceListenerWritesTraceLinesToItsFile()
        {
            string file = Path.Combine(Path.GetTempPath(), "trace_" + Guid.NewGuid().ToString("N") + ".log");
            // The listener is never added to Trace.Listeners here, yet the trace lines reach it,
            // so its constructor must register it.
            FileTraceListener listener = new FileTraceListener(file);
            try
            {
                Trace.WriteLine("connected COM3");
                Trace.WriteLine("parameter upload done");
            }
            finally
            {
                // Close must flush and release the file before the file is read back.
                listener.Close();
            }
            string text = File.ReadAllText(file);
            Assert.Contains("connected COM3", text);
            Assert.Contains("parameter upload done", text);
            File.Delete(file);
        }

        [Fact]
        public void FileTraceListenerKeepsAnExistingLog()
        {
            string file = Path.Combine(Path.GetTempPath(), "trace_" + Guid.NewGuid().ToString("N") + ".log");
            string firstRun = "connected COM3, parameter upload done" + Environment.NewLine;
            File.WriteAllText(file, firstRun);
            FileTraceListener listener = new FileTraceListener(file);
            try
            {
                Trace.WriteLine("verify ok");
            }
            finally
            {
                listener.Close();
            }
            // Exact equality shows that the old content is kept and that each WriteLine adds just
            // the message and Environment.NewLine, with no prefix.
            Assert.Equal(firstRun + "verify ok" + Environment.NewLine, File.ReadAllText(file));
            File.Delete(file);
        }

        [Fact]
        public void TraceLinesAppearInTheTextBox()
        {
            using (Form f = new Form())
            {
                TextBox tb = new TextBox { Multiline = true, Size = new Size(300, 200) };
                Button other = new Button { Top = 210 };
                f.Controls.Add(tb);
                f.Controls.Add(other);
                f.Show();
                // While the user is in the box the lines are held back, so the focus is elsewhere.
                other.Focus();
                // As with FileTraceListener, the constructor hooks the listener into Trace.
                TextBoxTraceListener listener = new TextBoxTraceListener(tb);
                try
                {
                    Trace.WriteLine("download parameter");
                    Trace.WriteLine("verify ok");
                    // The box is written on the UI thread, from the message queue.
                    for (int i = 0; i < 20 && !tb.Text.Contains("verify ok"); i++)
                        Application.DoEvents();
                }
                finally
                {
                    // The listener is removed by hand so that trace output from later facts does
                    // not reach this box after its form is disposed.
                    Trace.Listeners.Remove(listener);
                }
                // Up to 20 DoEvents passes give the queued writes time to arrive, and the loop
                // stops as soon as the last line is in the box.
                Assert.Contains("download parameter", tb.Text);
                // Lines appear in the order they were traced.
                Assert.True(tb.Text.IndexOf("download parameter") < tb.Text.IndexOf("verify ok"));
            }
        }

        [Fact]
        public void TreeViewShowsItsNodes()
        {
            using (Form f = new Form())
            {
                EnhancedTreeView tv = new EnhancedTreeView { Size = new Size(200, 200) };
                f.Controls.Add(tv);
                // The nodes are added after Show, so they go into a control whose handle already
                // exists.
                f.Show();
                TreeNode box = tv.Nodes.Add("Control box");
                box.Nodes.Add("Handset");
                box.Expand();
                Assert.True(tv.IsHandleCreated);
                Assert.True(box.IsExpanded);
                Assert.Equal("Handset", tv.Nodes[0].Nodes[0].Text);
            }
        }

        [Fact]
        public void RingBufferKeepsTheNewestLines()
        {
            RingStringBuffer buffer = new RingStringBuffer(3);
            foreach (string s in new[] { "a", "b", "c", "d" }) buffer.Add(s);
            // With capacity 3, "a" is dropped. Nulls are filtered out and the rest is sorted, so
            // only the set of kept lines is compared, not slot order or empty slots.
            Assert.Equal(new[] { "b", "c", "d" }, buffer.GetBuffer().Where(s => s != null).OrderBy(s => s));
        }

        [Fact]
        public void RingBufferKeepsTextWrittenWithoutLineEnd()
        {
            RingStringBuffer buffer = new RingStringBuffer(3);
            buffer.Append("COM3: ");
            buffer.Append("connected");
            buffer.Add("verify ok");
            // Append extends the open line without ending it. Add closes that line and stores its
            // own text as the next line, and ToString puts Environment.NewLine after each line.
            Assert.Equal("COM3: connected" + Environment.NewLine + "verify ok" + Environment.NewLine, buffer.ToString());
        }
    }
}
