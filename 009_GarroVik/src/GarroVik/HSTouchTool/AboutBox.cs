/*
 * Shows a borderless, topmost about dialog. Its labels are filled from assembly metadata, and its
 * background logo cross-fades from a grayscale copy to the full-colour image when the form loads.
 * AboutBox_Load keeps the original bitmap, makes a colour clone and a grayscale clone, and starts
 * a 20 ms timer whose ticks call doFade2Gray. doFade2Gray blends the two clones by the shared
 * sglAlpha weight and steps that weight until it passes a bound. doFadeout runs the blend
 * backwards with a larger negative step and also lowers the form's Opacity through doTransparent.
 * The clones and the colour matrix are created only in Load, so both fade methods need Load to
 * have run first.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace GarroVik.HSTouchTool
{
    internal class AboutBox : Form
    {
        /// <summary>
        /// Metadata reader created in AboutBox_Load; its values replace the label texts set by the
        /// constructor.
        /// </summary>
        private AssemblyInfo My;
        /// <summary>
        /// Background image as it was before Load replaced it; OKButton_Click puts it back before
        /// closing.
        /// </summary>
        private Bitmap oOrigBitmap;
        /// <summary>
        /// Colour copy of the logo, drawn with weight sglAlpha in each blended frame.
        /// </summary>
        private Bitmap oBitmapTmp1;
        /// <summary>
        /// Grayscale copy of the logo, drawn over the colour copy with weight 1 - sglAlpha.
        /// </summary>
        private Bitmap oBitmapTmp2;
        /// <summary>
        /// Window opacity that doFadeout starts from; doTransparent lowers it toward dblOpacityMin.
        /// </summary>
        private double dblOpacityStart = 0.9d;
        private double dblOpacity;
        private double dblOpacityMin = 0.25d;
        /// <summary>
        /// Per-frame opacity step; doFadeout recalculates it so opacity reaches the minimum in
        /// about as many frames as the colour fade takes.
        /// </summary>
        private double dblDeltaOpacity = 0.05d;
        internal System.Windows.Forms.Timer tmrDisplayFrame = new System.Windows.Forms.Timer();
        /// <summary>
        /// Current blend weight of the colour image: 0 shows only the grayscale copy and 1 shows
        /// only the colour copy.
        /// </summary>
        private float sglAlpha;
        /// <summary>
        /// Signed alpha step added after each frame: positive while the colour fades in on load,
        /// negative during doFadeout.
        /// </summary>
        private float sglDeltaAlpha = 0.035f;
        /// <summary>
        /// Identity colour matrix except for Matrix33, which scales source alpha and is set before
        /// each of the two draws in doFade2Gray.
        /// </summary>
        private System.Drawing.Imaging.ColorMatrix oColorMatrix;

        private System.ComponentModel.IContainer components;
        internal Label lblLGPL;
        internal TextBox TextBoxDescription;
        internal Label LabelCompanyName;
        internal Label LabelCopyright;
        internal Label lblUser;
        internal Label LabelVersion;
        internal Label LabelProductName;
        internal Button OKButton;

        /// <summary>
        /// Fills the labels from the reflection properties below. AboutBox_Load later overwrites
        /// the same labels with values from AssemblyInfo, so the Load values are the ones that are
        /// shown.
        /// </summary>
        public AboutBox()
        {
            InitializeComponent();

            // Set the title of the form.
            Text = string.Format("About {0} {0}", AssemblyTitle);
            // Initialize all of the text displayed on the About Box.
            LabelProductName.Text = AssemblyProduct;
            LabelVersion.Text = string.Format("Version {0} {0}", AssemblyVersion);
            LabelCopyright.Text = AssemblyCopyright;
            LabelCompanyName.Text = AssemblyCompany;
            TextBoxDescription.Text = AssemblyDescription;
            // Double buffering and all-painting-in-WM_PAINT cut flicker while the background image
            // is swapped every 20 ms; UpdateStyles applies the flags.
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.UserPaint, true);
            UpdateStyles();
        }
        // Assemblyanzeige ...
        public string AssemblyTitle
        {
            get
            {

                // Die Titel der Eigenschaften abrufen
                object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyTitleAttribute), false);
                // Falls back to the file name of the assembly's CodeBase when there is no title
                // attribute or the title is empty.
                if (attributes.Length > 0)
                {
                    AssemblyTitleAttribute titleAttribute = (AssemblyTitleAttribute)attributes[0];
                    if (titleAttribute.Title != "")
                    {
                        return titleAttribute.Title;
                    }
                }

                return System.IO.Path.GetFileNameWithoutExtension(Assembly.GetExecutingAssembly().CodeBase);
            }
        }
        public string AssemblyVersion
        {
            get
            {
                return Assembly.GetExecutingAssembly().GetName().Version.ToString();
            }
        }
        public string AssemblyDescription
        {
            get
            {
                object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyDescriptionAttribute), false);
                if (attributes.Length == 0)
                {
                    return "";
                }
                return ((AssemblyDescriptionAttribute)attributes[0]).Description;
            }
        }
        public string AssemblyProduct
        {
            get
            {
                object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyProductAttribute), false);
                if (attributes.Length == 0)
                {
                    return "";
                }
                return ((AssemblyProductAttribute)attributes[0]).Product;
            }
        }
        public string AssemblyCopyright
        {
            get
            {
                object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyCopyrightAttribute), false);
                if (attributes.Length == 0)
                {
                    return "";
                }
                return ((AssemblyCopyrightAttribute)attributes[0]).Copyright;
            }
        }
        public string AssemblyCompany
        {
            get
            {
                object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyCompanyAttribute), false);
                if (attributes.Length == 0)
                {
                    return "";
                }
                return ((AssemblyCompanyAttribute)attributes[0]).Company;
            }
        }

        private void OKButton_Click(object sender, EventArgs e)
        {
            BackgroundImage = oOrigBitmap;
            Close();
        }

        /// <summary>
        /// Runs once when the form loads. It sets the texts, builds the two bitmaps for blending,
        /// shows the grayscale copy first and starts the fade-in timer.
        /// </summary>
        private void AboutBox_Load(object sender, EventArgs e)
        {
            My = new AssemblyInfo(Assembly.GetExecutingAssembly());

            // Set the title of the form.
            string ApplicationTitle;
            // Uses the assembly name when the title is null or empty; GetFileNameWithoutExtension
            // drops everything from the last dot, so a name "A.B" yields "A".
            if (null != My.Title && 0 != My.Title.Length)
            {
                ApplicationTitle = My.Title;
            }
            else
            {
                ApplicationTitle = Path.GetFileNameWithoutExtension(My.AssemblyName);
            }
            Text = string.Format("About {0}", ApplicationTitle);


            // Initialize all of the text displayed on the About Box.
            LabelProductName.Text = My.ProductName;
            string sVersion = string.Format("{0} {1}", "Version: ", My.Version.ToString());
            LabelVersion.Text = sVersion;
            lblUser.Text = "User: Standard";
            LabelCopyright.Text = My.Copyright;
            LabelCompanyName.Text = My.CompanyName;
            TextBoxDescription.Text = My.Description;

            // The clones let the blend draw from untouched copies while BackgroundImage is
            // replaced every frame. convertImage2Grayscale changes the bitmap it is given, which
            // is why it receives a clone.
            oOrigBitmap = (Bitmap)BackgroundImage;
            oBitmapTmp1 = ((Bitmap)BackgroundImage.Clone());
            oBitmapTmp1.SetResolution(BackgroundImage.HorizontalResolution, BackgroundImage.VerticalResolution);
            oBitmapTmp2 = convertImage2Grayscale((Bitmap)((Bitmap)BackgroundImage.Clone()));
            oBitmapTmp2.SetResolution(BackgroundImage.HorizontalResolution, BackgroundImage.VerticalResolution);
            Opacity = 1d;
            // Matches sglAlpha = 0 below, so the first timer frame shows the same grayscale image
            // and does not jump.
            BackgroundImage = oBitmapTmp2;
            Refresh();

            oColorMatrix = new System.Drawing.Imaging.ColorMatrix
            {
                Matrix00 = 1f,
                Matrix11 = 1f,
                Matrix22 = 1f,
                Matrix44 = 1f
            };
            sglAlpha = 0f;
            sglDeltaAlpha = 0.035f;
            tmrDisplayFrame.Tick += new System.EventHandler(tmrDisplayFrame_Tick);
            // At 20 ms per tick and a step of 0.035, about 28 frames run, roughly 0.56 s, before
            // doFade2Gray stops the timer.
            tmrDisplayFrame.Interval = 20;
            tmrDisplayFrame.Start();
        }

        private void tmrDisplayFrame_Tick(object sender, EventArgs e)
        {
            doFade2Gray();
        }

        /// <summary>
        /// Plays the blend backwards on the calling thread, from colour to gray, while lowering
        /// opacity. Example: the step 0.035 becomes -0.0875, giving round(1/0.0875) = 11 frames.
        /// The opacity step is (0.9 - 0.25) / 11 ≈ 0.059, which would take round(0.9/0.059) = 15
        /// frames, so the frame count stays 11.
        /// </summary>
        public void doFadeout()
        {
            sglAlpha = 1f;
            sglDeltaAlpha = Convert.ToSingle(sglDeltaAlpha * 2.5d);
            sglDeltaAlpha *= -1f;
            var iNumbFrames = Convert.ToInt32(1f / Math.Abs(sglDeltaAlpha));

            dblOpacity = dblOpacityStart;
            dblDeltaOpacity = Convert.ToDouble((Math.Abs(dblOpacityStart) - Math.Abs(dblOpacityMin)) / iNumbFrames);
            var iNumbFramesOpacity = Convert.ToInt32(dblOpacityStart / Math.Abs(dblDeltaOpacity));
            if (iNumbFramesOpacity < iNumbFrames)
            {
                iNumbFrames = iNumbFramesOpacity;
            }


            // Stops when doFade2Gray reports its bound or after iNumbFrames frames, whichever
            // comes first.
            for (int i = 0; !(doFade2Gray(true) || i >= iNumbFrames); i++)
            {
                Thread.Sleep(1);
            }
        }

        /// <summary>
        /// Returns true without changing anything once opacity is at or below the minimum.
        /// Otherwise it lowers Opacity by one step and repaints.
        /// </summary>
        private bool doTransparent()
        {
            if (dblOpacity <= 0d | dblOpacity <= dblOpacityMin)
            {
                return true;
            }

            dblOpacity -= dblDeltaOpacity;
            Opacity = dblOpacity;
            Refresh();
            return false;
        }

        private bool doFade2Gray()
        {
            return doFade2Gray(false);
        }

        /// <summary>
        /// Draws one blended frame, then advances sglAlpha. It returns true and stops the timer
        /// once sglAlpha has left its range; with the positive step that happens when sglAlpha
        /// reaches 1 - step, 0.965 for the default step. With a negative step the upper bound
        /// becomes 1 + |step|, so a start at 1 still draws, and the lower bound is -|step|.
        /// </summary>
        private bool doFade2Gray(bool bDoTransparent)
        {
            if (sglAlpha >= (Convert.ToSingle(1) - sglDeltaAlpha) || sglAlpha < (Convert.ToSingle(0) -
                Math.Abs(sglDeltaAlpha)))
            {
                tmrDisplayFrame.Stop();
                return true;
            }

            var oImgAttr = new System.Drawing.Imaging.ImageAttributes();
            var oTmpBitmap = new Bitmap(oBitmapTmp1.Width, oBitmapTmp1.Height);
            oTmpBitmap.SetResolution(oBitmapTmp1.HorizontalResolution, oBitmapTmp1.VerticalResolution);
            var oGraphTmp = Graphics.FromImage(oTmpBitmap);
            System.Drawing.GraphicsUnit oGraphUnit = GraphicsUnit.Pixel;
            // Pixel bounds of the colour copy, used as the target rectangle for both draws so the
            // two layers line up.
            Rectangle oBounds = Rectangle.Round(oBitmapTmp1.GetBounds(ref oGraphUnit));
            oColorMatrix.Matrix33 = sglAlpha;
            oImgAttr.SetColorMatrix(oColorMatrix);
            oGraphTmp.DrawImage(oBitmapTmp1, oBounds, 0, 0, oBitmapTmp1.Width, oBitmapTmp1.Height, GraphicsUnit.Pixel, oImgAttr);
            // The grayscale copy is drawn on top with the opposite weight, so at sglAlpha 0.3 the
            // frame is about 30% colour and 70% gray.
            oColorMatrix.Matrix33 = (1 - sglAlpha);
            oImgAttr.SetColorMatrix(oColorMatrix);
            oGraphTmp.DrawImage(oBitmapTmp2, oBounds, 0, 0, oBitmapTmp2.Width, oBitmapTmp2.Height, GraphicsUnit.Pixel, oImgAttr);
            oGraphTmp.Dispose();
            oImgAttr.Dispose();
            // Only the doFadeout path also steps the window opacity.
            if (bDoTransparent)
            {
                doTransparent();
            }

            // Refresh repaints at once instead of waiting for a queued paint, so each frame is
            // visible even inside the doFadeout loop.
            BackgroundImage = oTmpBitmap;
            Refresh();
            sglAlpha += sglDeltaAlpha;
            return false;
        }

        /// <summary>
        /// Draws the bitmap onto itself through a colour matrix that sets each of R, G and B to
        /// 0.299R + 0.587G + 0.114B, the BT.601 luma weights. Alpha passes through unchanged. The
        /// same instance is changed and returned.
        /// </summary>
        private Bitmap convertImage2Grayscale(Bitmap oBitmapImage)
        {
            var colorMatrix = new System.Drawing.Imaging.ColorMatrix(new float[][] {
                new float[] {
                    0.299f, 0.299f, 0.299f, 0f, 0f},
                new float[] {0.587f, 0.587f, 0.587f, 0f, 0f},
                new float[] {0.114f, 0.114f, 0.114f, 0f, 0f},
                new float[] {0f, 0f, 0f, 1f, 0f},
                new float[] {0f, 0f, 0f, 0f, 1f}})
            ;
            var newImgAttributes = new System.Drawing.Imaging.ImageAttributes();
            newImgAttributes.SetColorMatrix(colorMatrix);

            System.Drawing.Graphics newGraphics = System.Drawing.Graphics.FromImage(oBitmapImage);
            newGraphics.DrawImage(oBitmapImage, new System.Drawing.Rectangle(0, 0, oBitmapImage.Width, oBitmapImage.Height), 0, 0, oBitmapImage.Width, oBitmapImage.Height, System.Drawing.GraphicsUnit.Pixel, newImgAttributes);
            newGraphics.Dispose();
            newImgAttributes.Dispose();
            return oBitmapImage;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. It loads the logo resource as BackgroundImage, which AboutBox_Load
        /// captures and clones, and makes the form borderless, topmost and centred on its parent.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(AboutBox));
            lblLGPL = new Label();
            TextBoxDescription = new TextBox();
            LabelCompanyName = new Label();
            LabelCopyright = new Label();
            lblUser = new Label();
            LabelVersion = new Label();
            LabelProductName = new Label();
            OKButton = new Button();
            SuspendLayout();
            //
            // lblLGPL
            //
            lblLGPL.BackColor = Color.Transparent;
            lblLGPL.Font = new Font("Microsoft Sans Serif", 6.5f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            lblLGPL.Location = new Point(15, 395);
            lblLGPL.Name = "lblLGPL";
            lblLGPL.Size = new Size(292, 76);
            lblLGPL.TabIndex = 15;
            //
            // TextBoxDescription
            //
            TextBoxDescription.BackColor = Color.WhiteSmoke;
            TextBoxDescription.Location = new Point(16, 344);
            TextBoxDescription.Multiline = true;
            TextBoxDescription.Name = "TextBoxDescription";
            TextBoxDescription.ReadOnly = true;
            TextBoxDescription.Size = new Size(288, 48);
            TextBoxDescription.TabIndex = 14;
            TextBoxDescription.Text = resources.GetString("TextBoxDescription.Text");
            //
            // LabelCompanyName
            //
            LabelCompanyName.BackColor = Color.Transparent;
            LabelCompanyName.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold, GraphicsUnit.Point, (byte)0);
            LabelCompanyName.Location = new Point(326, 435);
            LabelCompanyName.Name = "LabelCompanyName";
            LabelCompanyName.Size = new Size(245, 16);
            LabelCompanyName.TabIndex = 13;
            LabelCompanyName.Text = "Company Name";
            //
            // LabelCopyright
            //
            LabelCopyright.BackColor = Color.Transparent;
            LabelCopyright.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold, GraphicsUnit.Point, (byte)0);
            LabelCopyright.Location = new Point(326, 404);
            LabelCopyright.Name = "LabelCopyright";
            LabelCopyright.Size = new Size(245, 16);
            LabelCopyright.TabIndex = 12;
            LabelCopyright.Text = "Copyright";
            //
            // lblUser
            //
            lblUser.BackColor = Color.Transparent;
            lblUser.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold, GraphicsUnit.Point, (byte)0);
            lblUser.Location = new Point(326, 343);
            lblUser.Name = "lblUser";
            lblUser.Size = new Size(245, 16);
            lblUser.TabIndex = 10;
            lblUser.Text = "User";
            //
            // LabelVersion
            //
            LabelVersion.BackColor = Color.Transparent;
            LabelVersion.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold, GraphicsUnit.Point, (byte)0);
            LabelVersion.Location = new Point(326, 372);
            LabelVersion.Name = "LabelVersion";
            LabelVersion.Size = new Size(245, 16);
            LabelVersion.TabIndex = 11;
            LabelVersion.Text = "Version";
            //
            // LabelProductName
            //
            LabelProductName.AutoSize = true;
            LabelProductName.BackColor = Color.Transparent;
            LabelProductName.Font = new Font("Microsoft Sans Serif", 14.25f, FontStyle.Bold, GraphicsUnit.Point, (byte)0);
            LabelProductName.Location = new Point(12, 310);
            LabelProductName.Name = "LabelProductName";
            LabelProductName.Size = new Size(143, 24);
            LabelProductName.TabIndex = 9;
            LabelProductName.Text = "Product Name";
            //
            // OKButton
            //
            OKButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            OKButton.BackColor = Color.White;
            OKButton.DialogResult = DialogResult.Cancel;
            OKButton.FlatStyle = FlatStyle.Popup;
            OKButton.Font = new Font("Microsoft Sans Serif", 11.25f, FontStyle.Bold, GraphicsUnit.Point, (byte)0);
            OKButton.Location = new Point(204, 482);
            OKButton.Name = "OKButton";
            OKButton.Size = new Size(103, 41);
            OKButton.TabIndex = 8;
            OKButton.Text = "&OK";
            OKButton.UseVisualStyleBackColor = false;
            OKButton.Click += new System.EventHandler(OKButton_Click);
            //
            // AboutBox
            //
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.FromArgb(235, 246, 252);
            BackgroundImage = Properties.Resources.LDLogo;
            BackgroundImageLayout = ImageLayout.Zoom;
            ClientSize = new Size(601, 559);
            Controls.Add(lblLGPL);
            Controls.Add(TextBoxDescription);
            Controls.Add(LabelCompanyName);
            Controls.Add(LabelCopyright);
            Controls.Add(lblUser);
            Controls.Add(LabelVersion);
            Controls.Add(LabelProductName);
            Controls.Add(OKButton);
            DoubleBuffered = true;
            FormBorderStyle = FormBorderStyle.None;
            Icon = (Icon)resources.GetObject("$this.Icon");
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "AboutBox";
            Padding = new Padding(9);
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "AboutBox";
            TopMost = true;
            Load += new System.EventHandler(AboutBox_Load);
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
