using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GarroVik.UserControls2
{
    /// <summary>
    /// TextBox that shows a grey hint text while it is empty and has no focus.
    /// The hint is only painted, it never becomes part of Text.
    /// </summary>
    public class EnhancedHintTextBox : TextBox
    {
        private const int WM_PAINT = 0x000F;

        private string sHintText = String.Empty;

        /// <summary>
        /// Text shown while the box is empty and not focused
        /// </summary>
        [Category("Appearance"), DefaultValue("")]
        public string _HintText
        {
            get { return sHintText; }
            set
            {
                sHintText = value ?? String.Empty;
                Invalidate();
            }
        }

        /// <summary>
        /// True while the hint is to be shown instead of the (empty) text
        /// </summary>
        private bool HintVisible
        {
            get { return TextLength == 0 && !Focused && sHintText.Length != 0; }
        }

        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);

            // The text box paints itself natively; the hint is drawn on top afterwards.
            if (m.Msg == WM_PAINT && HintVisible)
            {
                using (Graphics g = CreateGraphics())
                {
                    TextRenderer.DrawText(g, sHintText, Font, ClientRectangle, SystemColors.GrayText, BackColor,
                        TextFormatFlags.Left | TextFormatFlags.Top | TextFormatFlags.NoPadding);
                }
            }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            Invalidate();
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            Invalidate();
        }

        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
            Invalidate();
        }
    }
}
