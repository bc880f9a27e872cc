/*
 * Builds a form holding the search grid, a hint text box, a split check button and a text box that
 * receives trace lines, then drives each control from code and prints what it observes to the
 * console. FindAll reaches controls nested inside others, which is how the grid's own search box
 * and column check boxes are found. The form is shown before any input is set, and the trace
 * listener is removed before the form is closed and disposed at the end of the using block.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace GarroVik.UserControls2.Example
{
    /// <summary>
    /// Example of GarroVik.UserControls2: each main control on one form, driven with made-up input.
    /// </summary>
    internal static class Program
    {
        /// <summary>
        /// Walks the control tree depth first, parent before its children, so matches at any depth
        /// are yielded. Children of a match are searched too.
        /// </summary>
        private static IEnumerable<T> FindAll<T>(Control parent) where T : Control
        {
            foreach (Control c in parent.Controls)
            {
                if (c is T t) yield return t;
                foreach (T inner in FindAll<T>(c)) yield return inner;
            }
        }

        [STAThread]
        private static void Main()
        {
            using (Form f = new Form { Text = "GarroVik.UserControls2 example", Size = new Size(700, 500) })
            {
                // Search grid: type a text, pick the column, rows without it are hidden.
                EnhancedSearchDataGridView grid = new EnhancedSearchDataGridView { AllowUserToAddRows = false, Size = new Size(400, 200) };
                f.Controls.Add(grid);
                grid.Columns.Add("Port", "Port");
                grid.Columns.Add("Device", "Device");
                grid.Rows.Add("COM1", "Control box");
                grid.Rows.Add("COM3", "Handset");
                grid.Rows.Add("COM4", "HANDSET touch");

                // Hint text box, split check button and a text box that receives trace lines.
                EnhancedHintTextBox hint = new EnhancedHintTextBox { _HintText = "Input search text", Width = 150, Left = 420 };
                TextBox traceBox = new TextBox { Multiline = true, Size = new Size(300, 150), Top = 220 };
                Button other = new Button { Top = 380 };
                ToolStrip strip = new ToolStrip();
                EnhancedToolStripSplitCheckButton split = new EnhancedToolStripSplitCheckButton { Text = "Log", CheckOnClick = true };
                strip.Items.Add(split);
                f.Controls.AddRange(new Control[] { hint, traceBox, other, strip });
                f.Show();
                // Moves focus off the hint box; the hint is only painted while that box is empty
                // and unfocused.
                other.Focus();

                // Single throws unless exactly one match exists, so the example stops if the grid
                // holds no search box or more than one.
                EnhancedHintTextBox search = FindAll<EnhancedHintTextBox>(grid).Single();
                CheckBox deviceColumn = FindAll<CheckBox>(grid).Single(cb => cb.Name == "Device");
                search.Text = "handset";
                // Unchecking and checking again raises a change even when the Device box was
                // already checked.
                deviceColumn.Checked = false;
                deviceColumn.Checked = true;
                Console.WriteLine("search grid: \"handset\" in Device shows " + string.Join(", ", grid.Rows.Cast<DataGridViewRow>().Where(r => r.Visible).Select(r => r.Cells[0].Value)));
                search.Text = "";
                Console.WriteLine("search grid: cleared shows " + grid.Rows.Cast<DataGridViewRow>().Count(r => r.Visible) + " rows");

                // The hint is only painted, so Text still prints as an empty string here.
                Console.WriteLine("hint text box: empty, hint \"" + hint._HintText + "\", text \"" + hint.Text + "\"");
                hint.Text = "COM3";
                Console.WriteLine("hint text box: typed text \"" + hint.Text + "\"");

                split.OnCheckChanged += (s, e) => Console.WriteLine("split check button: checked=" + split.Checked);
                split.PerformButtonClick();
                split.PerformButtonClick();

                TextBoxTraceListener listener = new TextBoxTraceListener(traceBox);
                Trace.WriteLine("download parameter");
                Trace.WriteLine("verify ok");
                // Processes queued window messages until the last trace line shows in the box, at
                // most 20 rounds, so the printout does not wait forever.
                for (int i = 0; i < 20 && !traceBox.Text.Contains("verify ok"); i++)
                    Application.DoEvents();
                Trace.Listeners.Remove(listener);
                Console.WriteLine("trace text box: " + traceBox.Text.Trim().Replace(Environment.NewLine, " | "));

                f.Close();
            }
            Console.WriteLine("done");
        }
    }
}
