/*
 * Shows a fixed-border dialog listing the files inside a ZIP file so the user can pick one, then
 * closes with a DialogResult. The constructor runs InitializeComponent first, then fills the
 * labels and list box and preselects the first entry. setButtonCaptions labels and hides the
 * buttons before determineDialogResult turns each caption into that button's result. After that it
 * picks the icon and default button, and resizes only when a non-default size is passed. On close,
 * the caller reads DialogResult and SelectedFile; without a selection, every button returns
 * Cancel.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;

namespace GarroVik.Tools2.UserControls
{
    public class FileSelectionDialog : Form
    {
        //
        // *********************************************************************************************************
        // constants
        // *********************************************************************************************************
        //
        private const int C_DEFAULTWIDTH = 440;   // width of the dialog box
        /// <summary>
        /// With the defaults, setSize would give the title and group box a width of 440 - 45 - 20 =
        /// 375 and the list box a width of 375 - 15 = 360.
        /// </summary>
        private const int C_DEFAULTHEIGHT = 340;   // height of the dialog box

        /// <summary>
        /// These border constants are only used by setSize to derive inner control sizes from the
        /// outer dialog size.
        /// </summary>
        private const int C_TOPBORDER = 41;  // border between top of dialog box and inner control
        private const int C_BOTTOMBORDER = 85;  // border between botton of dialog box and inner control
        private const int C_LEFTBORDER = 45;  // border between dialog box and inner control
        private const int C_RIGHTBORDER = 20;  // border between dialog box and inner control
        private const int C_INNERBORDERRIGHT = 15;  // border between inner control and controls placed within the scroll box
        private const int C_INNERBORDERBOTTOM = 20;  // border between inner control and controls placed within the scroll box

        //
        // *********************************************************************************************************
        // public data
        // *********************************************************************************************************
        //
        public enum UserDefaultButtonEnum
        {
            /// <summary>
            /// Default matches no case in the constructor's default-button switch, so no
            /// AcceptButton is set and the designer tab order stays as it is.
            /// </summary>
            Default = 0,
            Button1 = 1,
            Button2 = 2,
            Button3 = 3
        }

        //
        // *********************************************************************************************************
        // private data
        // *********************************************************************************************************
        //
        private IContainer components;
        internal GarroVik.UserControls2.EnhancedLabel lblTitle;
        internal PictureBox pbIcon;
        internal GroupBox gbGroupBox;
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button Button3;
        internal Button Button2;
        internal Button Button1;
        internal Label lblZIPFileName;
        internal Label lblZIPFileTitle;
        internal ListBox lbFiles;
        internal Label lblInfo;
        /// <summary>
        /// Read only by the list box double-click handler, which closes the dialog with this value
        /// whichever buttons are shown.
        /// </summary>
        private DialogResult oAcceptResult = DialogResult.OK;

        /// <summary>
        /// intWidth and intHeight default to the designer size constants, so setSize runs only if a
        /// caller passes another size. A null lstFiles throws at ToArray.
        /// </summary>
        public FileSelectionDialog(string strTopTitle, string strTitle, string strZipFile, List<string> lstFiles, MessageBoxIcon oMessageBoxIcon, MessageBoxButtons oButtons, UserDefaultButtonEnum oDefaultButton, int intWidth = C_DEFAULTWIDTH, int intHeight = C_DEFAULTHEIGHT)
        {
            InitializeComponent();

            // init form

            this.Text = strTopTitle;
            lblTitle.Text = strTitle;

            // add files to listbox

            lblZIPFileName.Text = strZipFile;

            // lbFiles.Sorted is true, so entries appear in sorted order, not in the order of
            // lstFiles.
            lbFiles.Items.Clear();
            lbFiles.Items.AddRange(lstFiles.ToArray());

            if (lbFiles.Items.Count > 0)
            {
                // Preselecting makes SelectedFile non-null, so a button click returns its
                // caption's result right away. An empty list leaves no selection, so every button
                // returns Cancel.
                lbFiles.SelectedIndex = 0;
            }

            // control buttons

            setButtonCaptions(oButtons);
            // This must run after setButtonCaptions, because the result is derived from the
            // caption. A hidden button keeps its designer text, such as "Button3", which maps to
            // None.
            Button1.DialogResult = determineDialogResult(Button1.Text);
            Button2.DialogResult = determineDialogResult(Button2.Text);
            Button3.DialogResult = determineDialogResult(Button3.Text);

            // handle icon

            switch (oMessageBoxIcon)
            {
                // Hand shares its value with Error and Stop, so those also land here. Exclamation
                // matches Warning, and Asterisk matches Information, in the cases below.
                case MessageBoxIcon.Hand:
                    {
                        pbIcon.Image = SystemIcons.Error.ToBitmap();
                        break;
                    }

                case MessageBoxIcon.Exclamation:
                    {
                        pbIcon.Image = SystemIcons.Exclamation.ToBitmap();
                        break;
                    }

                case MessageBoxIcon.Asterisk:
                    {
                        pbIcon.Image = SystemIcons.Information.ToBitmap();
                        break;
                    }

                case MessageBoxIcon.Question:
                    {
                        pbIcon.Image = SystemIcons.Question.ToBitmap();
                        break;
                    }

                // Every branch sets an image, so the logo55 image assigned in InitializeComponent
                // is always replaced.
                case MessageBoxIcon.None:
                default:
                    {
                        pbIcon.Image = SystemIcons.Information.ToBitmap();
                        break;
                    }
            }

            // set default button in the dialog box

            switch (oDefaultButton)
            {
                case UserDefaultButtonEnum.Button1:
                    {
                        // TabIndex 0 puts the default button at the front of the tab order, and
                        // AcceptButton makes Enter press it.
                        this.AcceptButton = Button1;
                        Button1.TabIndex = 0;
                        break;
                    }

                case UserDefaultButtonEnum.Button2:
                    {
                        this.AcceptButton = Button2;
                        Button2.TabIndex = 0;
                        break;
                    }

                case UserDefaultButtonEnum.Button3:
                    {
                        this.AcceptButton = Button3;
                        Button3.TabIndex = 0;
                        break;
                    }
            }

            // adjust size

            if ((intWidth != C_DEFAULTWIDTH) | (intHeight != C_DEFAULTHEIGHT))
            {
                setSize(intWidth, intHeight);
            }

            TopMost = true;
        }

        /// <summary>
        /// Example: 600 x 400 gives a title and group box width of 535, a group box height of 274,
        /// and a list box of 520 x 254. lblInfo and the button panel are not resized; the panel is
        /// anchored bottom-right and follows the form.
        /// </summary>
        private void setSize(int intWidth, int intHeight)
        {
            this.Height = intHeight;
            this.Width = intWidth;
            lblTitle.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER;
            gbGroupBox.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER;
            gbGroupBox.Height = intHeight - C_TOPBORDER - C_BOTTOMBORDER;
            lbFiles.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER - C_INNERBORDERRIGHT;
            lbFiles.Height = intHeight - C_TOPBORDER - C_BOTTOMBORDER - C_INNERBORDERBOTTOM;
        }

        /// <summary>
        /// Buttons fill from the left in caption order, and unused ones are hidden. For example,
        /// YesNo gives Button1 "Yes" and Button2 "No", with Button3 hidden. OK and any unlisted
        /// value give a single "OK" button.
        /// </summary>
        private void setButtonCaptions(MessageBoxButtons oButtons)
        {
            string[] astrCaptions;
            switch (oButtons)
            {
                case MessageBoxButtons.OKCancel: astrCaptions = new[] { "OK", "Cancel" }; break;
                case MessageBoxButtons.AbortRetryIgnore: astrCaptions = new[] { "Abort", "Retry", "Ignore" }; break;
                case MessageBoxButtons.YesNoCancel: astrCaptions = new[] { "Yes", "No", "Cancel" }; break;
                case MessageBoxButtons.YesNo: astrCaptions = new[] { "Yes", "No" }; break;
                case MessageBoxButtons.RetryCancel: astrCaptions = new[] { "Retry", "Cancel" }; break;
                default: astrCaptions = new[] { "OK" }; break;
            }

            Button[] aButtons = { Button1, Button2, Button3 };
            for (int i = 0; i < aButtons.Length; i++)
            {
                if (i < astrCaptions.Length)
                {
                    aButtons[i].Text = astrCaptions[i];
                    aButtons[i].Visible = true;
                }
                else
                {
                    aButtons[i].Visible = false;
                }
            }
        }

        //
        // derive DialogResult based on Button Text since the Windows
        // designer is loosing the true DialogResult in InitializeComponent()
        //
        private DialogResult determineDialogResult(string strButtonText)
        {
            // Removing '&' mnemonic markers lets captions like "&Yes" still match "yes".
            strButtonText = strButtonText.Replace("&", "");

            switch (strButtonText.ToLower())
            {
                case "abort":
                    {
                        return DialogResult.Abort;
                    }

                case "cancel":
                    {
                        return DialogResult.Cancel;
                    }

                case "ignore":
                    {
                        return DialogResult.Ignore;
                    }

                case "no":
                    {
                        return DialogResult.No;
                    }

                case "none":
                    {
                        return DialogResult.None;
                    }

                case "ok":
                    {
                        return DialogResult.OK;
                    }

                case "retry":
                    {
                        return DialogResult.Retry;
                    }

                case "yes":
                    {
                        return DialogResult.Yes;
                    }
                // Any unrecognised caption, including the designer placeholders, yields None.
                default:
                    {
                        return DialogResult.None;
                    }
            }

        }

        /// <summary>
        /// Returns the selected item's text, or null when nothing is selected, which is possible
        /// only when the list is empty or the selection was cleared.
        /// </summary>
        public string SelectedFile
        {
            get
            {
                if (lbFiles.SelectedItem != null)
                {
                    return lbFiles.SelectedItem.ToString();
                }
                else
                {
                    return null;
                }
            }
        }

        private void lbFiles_DoubleClick(object sender, System.EventArgs e)
        {
            try
            {
                // Empty-text entries are ignored, so double-clicking them leaves the dialog open.
                // Any exception here is swallowed and the dialog stays open.
                if ((lbFiles.SelectedItem != null) && (lbFiles.SelectedItem.ToString().Length > 0))
                {
                    this.DialogResult = oAcceptResult;
                    this.Close();
                }
            }
            catch (System.Exception)
            {
                // ignore any exception
            }
        }

        /// <summary>
        /// The result is recomputed from the caption, and it overrides the Button.DialogResult set
        /// in the constructor. With no selection, even an "OK" button closes with Cancel.
        /// </summary>
        private void Button1_Click(object sender, System.EventArgs e)
        {
            // according to definition exitcode -> ok
            if (SelectedFile != null)
            {
                this.DialogResult = determineDialogResult(Button1.Text);
            }
            else
            {
                // according to definition exitcode -> cancel
                this.DialogResult = DialogResult.Cancel;
            }

            Close();
        }

        /// <summary>
        /// Same rule as Button1_Click, applied to the second button's caption.
        /// </summary>
        private void Button2_Click(object sender, System.EventArgs e)
        {
            // according to definition exitcode -> cancel
            if (SelectedFile != null)
            {
                this.DialogResult = determineDialogResult(Button2.Text);
            }
            else
            {
                // according to definition exitcode -> cancel
                this.DialogResult = DialogResult.Cancel;
            }

            Close();
        }

        /// <summary>
        /// Same rule as Button1_Click, applied to the third button's caption, which exists only for
        /// the three-button layouts.
        /// </summary>
        private void Button3_Click(object sender, System.EventArgs e)
        {
            // according to definition exitcode -> cancel
            if (SelectedFile != null)
            {
                this.DialogResult = determineDialogResult(Button3.Text);
            }
            else
            {
                // according to definition exitcode -> cancel
                this.DialogResult = DialogResult.Cancel;
            }

            Close();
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
        /// Builds the controls at the default layout. The button panel is anchored bottom-right and
        /// the buttons are centred in its three columns. Layout stays suspended until every control
        /// is added, and the constructor overwrites the title, file name, captions and icon
        /// afterwards.
        /// </summary>
        private void InitializeComponent()
        {
            this.pbIcon = new PictureBox();
            this.gbGroupBox = new GroupBox();
            this.lblInfo = new Label();
            this.lblZIPFileName = new Label();
            this.lblZIPFileTitle = new Label();
            this.lbFiles = new ListBox();
            this.TableLayoutPanel1 = new TableLayoutPanel();
            this.Button3 = new Button();
            this.Button2 = new Button();
            this.Button1 = new Button();
            this.lblTitle = new GarroVik.UserControls2.EnhancedLabel();
           
            ((ISupportInitialize)(this.pbIcon)).BeginInit();
            this.gbGroupBox.SuspendLayout();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            
            // 
            // pbIcon
            // 
            this.pbIcon.Image = global::GarroVik.Properties.Resources.logo55;
            this.pbIcon.Location = new System.Drawing.Point(8, 10);
            this.pbIcon.Name = "pbIcon";
            this.pbIcon.Size = new System.Drawing.Size(32, 32);
            this.pbIcon.SizeMode = PictureBoxSizeMode.StretchImage;
            this.pbIcon.TabIndex = 6;
            this.pbIcon.TabStop = false;
         
            // 
            // gbGroupBox
            // 
            this.gbGroupBox.Controls.Add(this.lblInfo);
            this.gbGroupBox.Controls.Add(this.lblZIPFileName);
            this.gbGroupBox.Controls.Add(this.lblZIPFileTitle);
            this.gbGroupBox.Controls.Add(this.lbFiles);
            this.gbGroupBox.Location = new System.Drawing.Point(C_LEFTBORDER, 47);
            this.gbGroupBox.Name = "gbGroupBox";
            this.gbGroupBox.Size = new System.Drawing.Size(375, 215);
            this.gbGroupBox.TabIndex = 7;
            this.gbGroupBox.TabStop = false;
            
            // 
            // lblInfo
            // 
            this.lblInfo.Location = new System.Drawing.Point(6, 182);
            this.lblInfo.Name = "lblInfo";
            this.lblInfo.Size = new System.Drawing.Size(360, 30);
            this.lblInfo.TabIndex = 3;
            this.lblInfo.Text = "Zip file contains more than one embedded file. Please select file and click 'OK'-button to load file.";

            // 
            // lblZIPFileName
            // 
            this.lblZIPFileName.AutoEllipsis = true;
            this.lblZIPFileName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblZIPFileName.Location = new System.Drawing.Point(76, 12);
            this.lblZIPFileName.Name = "lblZIPFileName";
            this.lblZIPFileName.Size = new System.Drawing.Size(285, 13);
            this.lblZIPFileName.TabIndex = 2;

            // 
            // lblZIPFileTitle
            // 
            this.lblZIPFileTitle.AutoSize = true;
            this.lblZIPFileTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblZIPFileTitle.Location = new System.Drawing.Point(6, 11);
            this.lblZIPFileTitle.Name = "lblZIPFileTitle";
            this.lblZIPFileTitle.Size = new System.Drawing.Size(55, 13);
            this.lblZIPFileTitle.TabIndex = 1;
            this.lblZIPFileTitle.Text = "ZIP-File:";
           
            // 
            // lbFiles
            // 
            this.lbFiles.FormattingEnabled = true;
            this.lbFiles.Location = new System.Drawing.Point(9, 32);
            this.lbFiles.Name = "lbFiles";
            this.lbFiles.ScrollAlwaysVisible = true;
            this.lbFiles.Size = new System.Drawing.Size(357, 147);
            this.lbFiles.Sorted = true;
            this.lbFiles.TabIndex = 0;
            this.lbFiles.DoubleClick += new System.EventHandler(this.lbFiles_DoubleClick);
            
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.TableLayoutPanel1.ColumnCount = 3;
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 91));
            this.TableLayoutPanel1.Controls.Add(this.Button3, 2, 0);
            this.TableLayoutPanel1.Controls.Add(this.Button2, 1, 0);
            this.TableLayoutPanel1.Controls.Add(this.Button1, 0, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(143, 268);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(279, 46);
            this.TableLayoutPanel1.TabIndex = 8;
          
            // 
            // Button3
            // 
            this.Button3.Anchor = AnchorStyles.None;
            this.Button3.BackColor = System.Drawing.Color.White;
            this.Button3.FlatStyle = FlatStyle.Flat;
            this.Button3.Location = new System.Drawing.Point(192, 5);
            this.Button3.Name = "Button3";
            this.Button3.Size = new System.Drawing.Size(83, 36);
            this.Button3.TabIndex = 2;
            this.Button3.Text = "Button3";
            this.Button3.Click += new System.EventHandler(this.Button3_Click);
            this.Button3.UseVisualStyleBackColor = false;
            
            // 
            // Button2
            // 
            this.Button2.Anchor = AnchorStyles.None;
            this.Button2.BackColor = System.Drawing.Color.White;
            this.Button2.FlatStyle = FlatStyle.Flat;
            this.Button2.Location = new System.Drawing.Point(98, 5);
            this.Button2.Name = "Button2";
            this.Button2.Size = new System.Drawing.Size(85, 36);
            this.Button2.TabIndex = 1;
            this.Button2.Text = "Button2";
            this.Button2.Click += new System.EventHandler(this.Button2_Click);
            this.Button2.UseVisualStyleBackColor = false;
            
            // 
            // Button1
            // 
            this.Button1.Anchor = AnchorStyles.None;
            this.Button1.BackColor = System.Drawing.Color.White;
            this.Button1.FlatStyle = FlatStyle.Flat;
            this.Button1.Location = new System.Drawing.Point(4, 5);
            this.Button1.Name = "Button1";
            this.Button1.Size = new System.Drawing.Size(85, 36);
            this.Button1.TabIndex = 0;
            this.Button1.Text = "Button1";
            this.Button1.Click += new System.EventHandler(this.Button1_Click);
            this.Button1.UseVisualStyleBackColor = false;
           
            // 
            // lblTitle
            // 
            this.lblTitle._BorderStyle3D = System.Windows.Forms.Border3DStyle.Etched;
            this.lblTitle._GradientColorOne = System.Drawing.Color.WhiteSmoke;
            this.lblTitle._GradientMode = GarroVik.UserControls2.EnhancedLabel.GradientModeEnum.HorizontalCenter;
            this.lblTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 10f, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblTitle.Location = new System.Drawing.Point(C_LEFTBORDER, 9);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(375, 35);
            this.lblTitle.TabIndex = 4;
            this.lblTitle.Text = "Title";
            this.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            
            //
            // FileSelectionDialog
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.WhiteSmoke;
            this.ClientSize = new System.Drawing.Size(434, 320);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Controls.Add(this.gbGroupBox);
            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.pbIcon);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FileSelectionDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "File Selection";
            this.TopMost = true;
            ((ISupportInitialize)(this.pbIcon)).EndInit();
            this.gbGroupBox.ResumeLayout(false);
            this.gbGroupBox.PerformLayout();
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
