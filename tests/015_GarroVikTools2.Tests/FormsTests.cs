/*
 * Runs Windows Forms parts of the library inside the test process: the font selector dialog, the
 * hidden message window with its handler, and the extension lists of FilterInfo. Modal dialogs are
 * answered by PressWhenShown. It must be called before the blocking call, so that its timer is
 * already running when the dialog's message loop starts.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Text;
using System.Linq;
using System.Windows.Forms;
using GarroVik.Tools2.Misc;
using GarroVik.Tools2.UserControls;
using GarroVik.Tools2.Utilities;
using GarroVik.Tools2.Utilities.USBClassLibrary;
using Xunit;

namespace GarroVik.Tools2.Tests
{
    public class FormsTests
    {
        /// <summary>Presses a button of the dialog that opens next, by its text.</summary>
        private static void PressWhenShown(string buttonText)
        {
            // A Windows Forms timer ticks on the UI thread. While ShowDialog blocks, the modal
            // loop keeps pumping messages, so the ticks still run.
            var timer = new Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                // A tick that comes before the dialog is open finds no modal form and simply waits
                // 200 ms for the next try.
                Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal);
                if (dialog == null)
                    return;
                // The timer is stopped before the click, so each call answers exactly one dialog.
                timer.Stop();
                // First throws inside the tick handler if no button carries that text.
                dialog.Controls.OfType<Button>().First(b => b.Text == buttonText).PerformClick();
            };
            timer.Start();
        }

        [Fact]
        public void FontSelectorReturnsTheChosenFontOrNothingOnCancel()
        {
            // The first installed family is used so the name is known to exist on the machine.
            string installed = new InstalledFontCollection().Families[0].Name;
            PressWhenShown("OK");
            Assert.Equal(installed, FontSelector.Sample(installed));
            // The dialog's cancel button carries the text "Abbrechen", and cancelling must give an
            // empty string.
            PressWhenShown("Abbrechen");
            Assert.Equal("", FontSelector.Sample(installed));
            // A name containing a fresh Guid cannot match any installed font.
            Assert.False(new FontSelector().IsFontInstalled("No Such Font " + Guid.NewGuid()));
        }

        private class MessageRecorder : IProcessWindowsMessage
        {
            /// <summary>
            /// Records only the message ids, in the order they arrive.
            /// </summary>
            public readonly List<int> Messages = new List<int>();

            public void ProcessWindowsMessage(Message m, int Msg, IntPtr WParam, IntPtr LParam, ref bool handled)
            {
                Messages.Add(Msg);
            }
        }

        [Fact]
        public void MessageWindowHandsItsMessagesToTheHandler()
        {
            var recorder = new MessageRecorder();
            using (var window = new MessageWindow(recorder))
            {
                // Moving the window out of view in the constructor already reaches the handler.
                const int WM_WINDOWPOSCHANGED = 0x47;
                Assert.Contains(WM_WINDOWPOSCHANGED, recorder.Messages);
                Assert.False(window.Visible);
            }
        }

        [Fact]
        public void FilterInfoKeepsItsOwnCopiesOfTheExtensions()
        {
            string[] extensions = { "*.lpt", "*.zip" };
            var filter = new FilterInfo("Parameter files", extensions);
            // Changing the caller's array afterwards must not reach the filter, so the constructor
            // has to copy the extensions.
            extensions[0] = "*.changed";
            Assert.Equal(new[] { "*.lpt", "*.zip" }, filter.Extensions);
            // Extensions and VisibleExtensions must be separate arrays, and setting null clears
            // both.
            Assert.NotSame(filter.Extensions, filter.VisibleExtensions);
            filter.setExtenstions(null);
            Assert.Null(filter.Extensions);
            Assert.Null(filter.VisibleExtensions);
        }
    }
}
