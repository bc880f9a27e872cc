using System.Drawing;
using System.Windows.Forms;
using GarroVik.Tools;
using GarroVik.UserControls.EnhancedDrawingArea;

namespace GarroVik.HSTouchTool
{
    /// <summary>
    /// Form for HS-Touch Tool Application
    /// </summary>
    public partial class FrmMain : UserControls.clsDPIAwarenessForm, EnhancedDrawingArea.IForm
    {
        /// <summary>
        /// Lays out the Touch UI tab; scan-time fields are capped at 64, and self/mutual threshold
        /// and scan fields start disabled.
        /// </summary>
        private void InitializeComponentPart3()
        {
            this.etbKeyHistory._MinValue = 0D;
            this.etbKeyHistory._NumericPrecision = 0;
            this.etbKeyHistory._TextDrawMode = GarroVik.UserControls.EnhancedLabel.TextDrawModeEnum.Normal;
            this.etbKeyHistory._TextValue = "10";
            this.etbKeyHistory._TimeSpanWrongKeyError = 250;
            this.etbKeyHistory._TrackbarBackColorError = Color.AliceBlue;
            this.etbKeyHistory._TrackbarBackColorNoError = Color.AliceBlue;
            this.etbKeyHistory.BackColor = Color.AliceBlue;
            this.etbKeyHistory.Location = new Point(429, 40);
            this.etbKeyHistory.Margin = new Padding(4);
            this.etbKeyHistory.MinimumSize = new Size(72, 88);
            this.etbKeyHistory.Name = "etbKeyHistory";
            this.etbKeyHistory.ReadOnly = false;
            this.etbKeyHistory.Size = new Size(125, 88);
            this.etbKeyHistory.TabIndex = 16;
            this.etbKeyHistory.TrackbarValue = 10;
            this.etbKeyHistory.ValidatingOnScroll = false;
            this.etbKeyHistory.EventValidUserInput += this.EtbKeyHistory_EventValidUserInput;
            // 
            // etbSelfTouchNoiseThreshLow
            // 
            this.etbSelfTouchNoiseThreshLow._AllowNegative = false;
            this.etbSelfTouchNoiseThreshLow._BackColorError = Color.OrangeRed;
            this.etbSelfTouchNoiseThreshLow._BackColorNoError = Color.White;
            this.etbSelfTouchNoiseThreshLow._BinaryDigits = -1;
            this.etbSelfTouchNoiseThreshLow._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbSelfTouchNoiseThreshLow._InputDataType = UserControls.EnhancedTextbox.enInputDataType.SHORT;
            this.etbSelfTouchNoiseThreshLow._MaxLabelTitle = " ";
            this.etbSelfTouchNoiseThreshLow._MaxValue = 255D;
            this.etbSelfTouchNoiseThreshLow._MidLabelTitle = " ";
            this.etbSelfTouchNoiseThreshLow._MinLabelTitle = " ";
            this.etbSelfTouchNoiseThreshLow._MinValue = 0D;
            this.etbSelfTouchNoiseThreshLow._NumericPrecision = 0;
            this.etbSelfTouchNoiseThreshLow._TextDrawMode = GarroVik.UserControls.EnhancedLabel.TextDrawModeEnum.Normal;
            this.etbSelfTouchNoiseThreshLow._TextValue = "6";
            this.etbSelfTouchNoiseThreshLow._TimeSpanWrongKeyError = 250;
            this.etbSelfTouchNoiseThreshLow._TrackbarBackColorError = Color.AliceBlue;
            this.etbSelfTouchNoiseThreshLow._TrackbarBackColorNoError = Color.AliceBlue;
            this.etbSelfTouchNoiseThreshLow.BackColor = Color.AliceBlue;
            this.etbSelfTouchNoiseThreshLow.Location = new Point(570, 40);
            this.etbSelfTouchNoiseThreshLow.Margin = new Padding(4);
            this.etbSelfTouchNoiseThreshLow.MinimumSize = new Size(72, 88);
            this.etbSelfTouchNoiseThreshLow.Name = "etbSelfTouchNoiseThreshLow";
            this.etbSelfTouchNoiseThreshLow.ReadOnly = false;
            this.etbSelfTouchNoiseThreshLow.Size = new Size(125, 88);
            this.etbSelfTouchNoiseThreshLow.TabIndex = 17;
            this.etbSelfTouchNoiseThreshLow.TrackbarValue = 6;
            this.etbSelfTouchNoiseThreshLow.ValidatingOnScroll = false;
            this.etbSelfTouchNoiseThreshLow.EventValidUserInput += this.EtbSelfTouchNoiseThreshLow_EventValidUserInput;
            // 
            // etbSelfTouchNoiseThreshHigh
            // 
            this.etbSelfTouchNoiseThreshHigh._AllowNegative = false;
            this.etbSelfTouchNoiseThreshHigh._BackColorError = Color.OrangeRed;
            this.etbSelfTouchNoiseThreshHigh._BackColorNoError = Color.White;
            this.etbSelfTouchNoiseThreshHigh._BinaryDigits = -1;
            this.etbSelfTouchNoiseThreshHigh._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbSelfTouchNoiseThreshHigh._InputDataType = UserControls.EnhancedTextbox.enInputDataType.SHORT;
            this.etbSelfTouchNoiseThreshHigh._MaxLabelTitle = " ";
            this.etbSelfTouchNoiseThreshHigh._MaxValue = 255D;
            this.etbSelfTouchNoiseThreshHigh._MidLabelTitle = " ";
            this.etbSelfTouchNoiseThreshHigh._MinLabelTitle = " ";
            this.etbSelfTouchNoiseThreshHigh._MinValue = 0D;
            this.etbSelfTouchNoiseThreshHigh._NumericPrecision = 0;
            this.etbSelfTouchNoiseThreshHigh._TextDrawMode = GarroVik.UserControls.EnhancedLabel.TextDrawModeEnum.Normal;
            this.etbSelfTouchNoiseThreshHigh._TextValue = "9";
            this.etbSelfTouchNoiseThreshHigh._TimeSpanWrongKeyError = 250;
            this.etbSelfTouchNoiseThreshHigh._TrackbarBackColorError = Color.AliceBlue;
            this.etbSelfTouchNoiseThreshHigh._TrackbarBackColorNoError = Color.AliceBlue;
            this.etbSelfTouchNoiseThreshHigh.BackColor = Color.AliceBlue;
            this.etbSelfTouchNoiseThreshHigh.Location = new Point(711, 40);
            this.etbSelfTouchNoiseThreshHigh.Margin = new Padding(4);
            this.etbSelfTouchNoiseThreshHigh.MinimumSize = new Size(72, 88);
            this.etbSelfTouchNoiseThreshHigh.Name = "etbSelfTouchNoiseThreshHigh";
            this.etbSelfTouchNoiseThreshHigh.ReadOnly = false;
            this.etbSelfTouchNoiseThreshHigh.Size = new Size(125, 88);
            this.etbSelfTouchNoiseThreshHigh.TabIndex = 18;
            this.etbSelfTouchNoiseThreshHigh.TrackbarValue = 9;
            this.etbSelfTouchNoiseThreshHigh.ValidatingOnScroll = false;
            this.etbSelfTouchNoiseThreshHigh.EventValidUserInput += this.EtbSelfTouchNoiseThreshHigh_EventValidUserInput;
            // 
            // lblSelfTouchNoiseThresholdHigh
            // 
            this.lblSelfTouchNoiseThresholdHigh.AutoSize = true;
            this.lblSelfTouchNoiseThresholdHigh.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblSelfTouchNoiseThresholdHigh.Location = new Point(711, 22);
            this.lblSelfTouchNoiseThresholdHigh.Name = "lblSelfTouchNoiseThresholdHigh";
            this.lblSelfTouchNoiseThresholdHigh.Size = new Size(132, 13);
            this.lblSelfTouchNoiseThresholdHigh.TabIndex = 60;
            this.lblSelfTouchNoiseThresholdHigh.Text = "SelfTouchNoiseThresh_Hi";
            // 
            // lblSelfTouchNoiseThresholdLow
            // 
            this.lblSelfTouchNoiseThresholdLow.AutoSize = true;
            this.lblSelfTouchNoiseThresholdLow.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblSelfTouchNoiseThresholdLow.Location = new Point(570, 22);
            this.lblSelfTouchNoiseThresholdLow.Name = "lblSelfTouchNoiseThresholdLow";
            this.lblSelfTouchNoiseThresholdLow.Size = new Size(134, 13);
            this.lblSelfTouchNoiseThresholdLow.TabIndex = 59;
            this.lblSelfTouchNoiseThresholdLow.Text = "SelfTouchNoiseThresh_Lo";
            // 
            // lblKeyHistory
            // 
            this.lblKeyHistory.AutoSize = true;
            this.lblKeyHistory.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblKeyHistory.Location = new Point(429, 22);
            this.lblKeyHistory.Name = "lblKeyHistory";
            this.lblKeyHistory.Size = new Size(94, 13);
            this.lblKeyHistory.TabIndex = 58;
            this.lblKeyHistory.Text = "Key History [10ms]";
            // 
            // lblKeyDetectionDelay
            // 
            this.lblKeyDetectionDelay.AutoSize = true;
            this.lblKeyDetectionDelay.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblKeyDetectionDelay.Location = new Point(288, 22);
            this.lblKeyDetectionDelay.Name = "lblKeyDetectionDelay";
            this.lblKeyDetectionDelay.Size = new Size(138, 13);
            this.lblKeyDetectionDelay.TabIndex = 57;
            this.lblKeyDetectionDelay.Text = "Key Detection Delay [10ms]";
            // 
            // lblSendKeyDelay
            // 
            this.lblSendKeyDelay.AutoSize = true;
            this.lblSendKeyDelay.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblSendKeyDelay.Location = new Point(6, 22);
            this.lblSendKeyDelay.Name = "lblSendKeyDelay";
            this.lblSendKeyDelay.Size = new Size(114, 13);
            this.lblSendKeyDelay.TabIndex = 56;
            this.lblSendKeyDelay.Text = "SendKey Delay [10ms]";
            // 
            // lblSendKeyDelayHighNoise
            // 
            this.lblSendKeyDelayHighNoise.AutoSize = true;
            this.lblSendKeyDelayHighNoise.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblSendKeyDelayHighNoise.Location = new Point(147, 22);
            this.lblSendKeyDelayHighNoise.Name = "lblSendKeyDelayHighNoise";
            this.lblSendKeyDelayHighNoise.Size = new Size(139, 13);
            this.lblSendKeyDelayHighNoise.TabIndex = 55;
            this.lblSendKeyDelayHighNoise.Text = "SendKey Delay High [10ms]";
            // 
            // lblSelfTouchThresh
            // 
            this.lblSelfTouchThresh.AutoSize = true;
            this.lblSelfTouchThresh.Enabled = false;
            this.lblSelfTouchThresh.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblSelfTouchThresh.Location = new Point(436, 8);
            this.lblSelfTouchThresh.Name = "lblSelfTouchThresh";
            this.lblSelfTouchThresh.Size = new Size(89, 13);
            this.lblSelfTouchThresh.TabIndex = 50;
            this.lblSelfTouchThresh.Text = "SelfTouchThresh";
            // 
            // cbDecimalPointEEPROMWritingIndicator
            // 
            this.cbDecimalPointEEPROMWritingIndicator.Location = new Point(165, 44);
            this.cbDecimalPointEEPROMWritingIndicator.Name = "cbDecimalPointEEPROMWritingIndicator";
            this.cbDecimalPointEEPROMWritingIndicator.Size = new Size(146, 34);
            this.cbDecimalPointEEPROMWritingIndicator.TabIndex = 8;
            this.cbDecimalPointEEPROMWritingIndicator.Text = "DecimalPoint EEPROM Writing Indicator";
            this.cbDecimalPointEEPROMWritingIndicator.UseVisualStyleBackColor = true;
            this.cbDecimalPointEEPROMWritingIndicator.CheckedChanged += this.CbDecimalPointEEPROMWritingIndicator_CheckedChanged;
            // 
            // lblSelfScanTime
            // 
            this.lblSelfScanTime.AutoSize = true;
            this.lblSelfScanTime.Enabled = false;
            this.lblSelfScanTime.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblSelfScanTime.Location = new Point(574, 8);
            this.lblSelfScanTime.Name = "lblSelfScanTime";
            this.lblSelfScanTime.Size = new Size(73, 13);
            this.lblSelfScanTime.TabIndex = 51;
            this.lblSelfScanTime.Text = "SelfScanTime";
            // 
            // cbAutoSleep10Min
            // 
            this.cbAutoSleep10Min.AutoSize = true;
            this.cbAutoSleep10Min.Location = new Point(165, 22);
            this.cbAutoSleep10Min.Name = "cbAutoSleep10Min";
            this.cbAutoSleep10Min.Size = new Size(131, 19);
            this.cbAutoSleep10Min.TabIndex = 7;
            this.cbAutoSleep10Min.Text = "AutoSleep (10 min)";
            this.cbAutoSleep10Min.UseVisualStyleBackColor = true;
            this.cbAutoSleep10Min.CheckedChanged += this.CbAutoSleep10Min_CheckedChanged;
            // 
            // lblMutTouchThresh
            // 
            this.lblMutTouchThresh.AutoSize = true;
            this.lblMutTouchThresh.Enabled = false;
            this.lblMutTouchThresh.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblMutTouchThresh.Location = new Point(718, 8);
            this.lblMutTouchThresh.Name = "lblMutTouchThresh";
            this.lblMutTouchThresh.Size = new Size(89, 13);
            this.lblMutTouchThresh.TabIndex = 52;
            this.lblMutTouchThresh.Text = "MutTouchThresh";
            // 
            // lblMutScanTime
            // 
            this.lblMutScanTime.AutoSize = true;
            this.lblMutScanTime.Enabled = false;
            this.lblMutScanTime.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblMutScanTime.Location = new Point(859, 8);
            this.lblMutScanTime.Name = "lblMutScanTime";
            this.lblMutScanTime.Size = new Size(73, 13);
            this.lblMutScanTime.TabIndex = 52;
            this.lblMutScanTime.Text = "MutScanTime";
            // 
            // etbMutScanTime
            // 
            this.etbMutScanTime._AllowNegative = false;
            this.etbMutScanTime._BackColorError = Color.OrangeRed;
            this.etbMutScanTime._BackColorNoError = Color.White;
            this.etbMutScanTime._BinaryDigits = -1;
            this.etbMutScanTime._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbMutScanTime._InputDataType = UserControls.EnhancedTextbox.enInputDataType.SHORT;
            this.etbMutScanTime._MaxLabelTitle = " ";
            this.etbMutScanTime._MaxValue = 64D;
            this.etbMutScanTime._MidLabelTitle = " ";
            this.etbMutScanTime._MinLabelTitle = " ";
            this.etbMutScanTime._MinValue = 0D;
            this.etbMutScanTime._NumericPrecision = 0;
            this.etbMutScanTime._TextDrawMode = GarroVik.UserControls.EnhancedLabel.TextDrawModeEnum.Normal;
            this.etbMutScanTime._TextValue = "50";
            this.etbMutScanTime._TimeSpanWrongKeyError = 250;
            this.etbMutScanTime._TrackbarBackColorError = Color.AliceBlue;
            this.etbMutScanTime._TrackbarBackColorNoError = Color.AliceBlue;
            this.etbMutScanTime.BackColor = Color.AliceBlue;
            this.etbMutScanTime.Enabled = false;
            this.etbMutScanTime.Location = new Point(862, 26);
            this.etbMutScanTime.Margin = new Padding(5);
            this.etbMutScanTime.MinimumSize = new Size(72, 90);
            this.etbMutScanTime.Name = "etbMutScanTime";
            this.etbMutScanTime.ReadOnly = false;
            this.etbMutScanTime.Size = new Size(122, 102);
            this.etbMutScanTime.TabIndex = C_CRITICAL_NUMBER_OF_BUTTONS;
            this.etbMutScanTime.TrackbarValue = 50;
            this.etbMutScanTime.ValidatingOnScroll = false;
            this.etbMutScanTime.EventValidUserInput += this.EtbMutScanTime_EventValidUserInput;
            // 
            // etbSelfTouchThresh
            // 
            this.etbSelfTouchThresh._AllowNegative = false;
            this.etbSelfTouchThresh._BackColorError = Color.OrangeRed;
            this.etbSelfTouchThresh._BackColorNoError = Color.White;
            this.etbSelfTouchThresh._BinaryDigits = -1;
            this.etbSelfTouchThresh._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbSelfTouchThresh._InputDataType = UserControls.EnhancedTextbox.enInputDataType.SHORT;
            this.etbSelfTouchThresh._MaxLabelTitle = " ";
            this.etbSelfTouchThresh._MaxValue = 255D;
            this.etbSelfTouchThresh._MidLabelTitle = " ";
            this.etbSelfTouchThresh._MinLabelTitle = " ";
            this.etbSelfTouchThresh._MinValue = 0D;
            this.etbSelfTouchThresh._NumericPrecision = 0;
            this.etbSelfTouchThresh._TextDrawMode = GarroVik.UserControls.EnhancedLabel.TextDrawModeEnum.Normal;
            this.etbSelfTouchThresh._TextValue = "100";
            this.etbSelfTouchThresh._TimeSpanWrongKeyError = 250;
            this.etbSelfTouchThresh._TrackbarBackColorError = Color.AliceBlue;
            this.etbSelfTouchThresh._TrackbarBackColorNoError = Color.AliceBlue;
            this.etbSelfTouchThresh.BackColor = Color.AliceBlue;
            this.etbSelfTouchThresh.Enabled = false;
            this.etbSelfTouchThresh.Location = new Point(436, 26);
            this.etbSelfTouchThresh.Margin = new Padding(5);
            this.etbSelfTouchThresh.MinimumSize = new Size(72, 90);
            this.etbSelfTouchThresh.Name = "etbSelfTouchThresh";
            this.etbSelfTouchThresh.ReadOnly = false;
            this.etbSelfTouchThresh.Size = new Size(122, 102);
            this.etbSelfTouchThresh.TabIndex = 9;
            this.etbSelfTouchThresh.TrackbarValue = 100;
            this.etbSelfTouchThresh.ValidatingOnScroll = false;
            this.etbSelfTouchThresh.EventValidUserInput += this.EtbSelfTouchThresh_EventValidUserInput;
            // 
            // etbMutTouchThresh
            // 
            this.etbMutTouchThresh._AllowNegative = false;
            this.etbMutTouchThresh._BackColorError = Color.OrangeRed;
            this.etbMutTouchThresh._BackColorNoError = Color.White;
            this.etbMutTouchThresh._BinaryDigits = -1;
            this.etbMutTouchThresh._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbMutTouchThresh._InputDataType = UserControls.EnhancedTextbox.enInputDataType.SHORT;
            this.etbMutTouchThresh._MaxLabelTitle = " ";
            this.etbMutTouchThresh._MaxValue = 255D;
            this.etbMutTouchThresh._MidLabelTitle = " ";
            this.etbMutTouchThresh._MinLabelTitle = " ";
            this.etbMutTouchThresh._MinValue = 0D;
            this.etbMutTouchThresh._NumericPrecision = 0;
            this.etbMutTouchThresh._TextDrawMode = GarroVik.UserControls.EnhancedLabel.TextDrawModeEnum.Normal;
            this.etbMutTouchThresh._TextValue = "250";
            this.etbMutTouchThresh._TimeSpanWrongKeyError = 250;
            this.etbMutTouchThresh._TrackbarBackColorError = Color.AliceBlue;
            this.etbMutTouchThresh._TrackbarBackColorNoError = Color.AliceBlue;
            this.etbMutTouchThresh.BackColor = Color.AliceBlue;
            this.etbMutTouchThresh.Enabled = false;
            this.etbMutTouchThresh.Location = new Point(718, 26);
            this.etbMutTouchThresh.Margin = new Padding(5);
            this.etbMutTouchThresh.MinimumSize = new Size(72, 90);
            this.etbMutTouchThresh.Name = "etbMutTouchThresh";
            this.etbMutTouchThresh.ReadOnly = false;
            this.etbMutTouchThresh.Size = new Size(122, 102);
            this.etbMutTouchThresh.TabIndex = 11;
            this.etbMutTouchThresh.TrackbarValue = 250;
            this.etbMutTouchThresh.ValidatingOnScroll = false;
            this.etbMutTouchThresh.EventValidUserInput += this.EtbMutThresh_EventValidUserInput;
            // 
            // etbSelfScanTime
            // 
            this.etbSelfScanTime._AllowNegative = false;
            this.etbSelfScanTime._BackColorError = Color.OrangeRed;
            this.etbSelfScanTime._BackColorNoError = Color.White;
            this.etbSelfScanTime._BinaryDigits = -1;
            this.etbSelfScanTime._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbSelfScanTime._InputDataType = UserControls.EnhancedTextbox.enInputDataType.SHORT;
            this.etbSelfScanTime._MaxLabelTitle = " ";
            this.etbSelfScanTime._MaxValue = 64D;
            this.etbSelfScanTime._MidLabelTitle = " ";
            this.etbSelfScanTime._MinLabelTitle = " ";
            this.etbSelfScanTime._MinValue = 0D;
            this.etbSelfScanTime._NumericPrecision = 0;
            this.etbSelfScanTime._TextDrawMode = GarroVik.UserControls.EnhancedLabel.TextDrawModeEnum.Normal;
            this.etbSelfScanTime._TextValue = "32";
            this.etbSelfScanTime._TimeSpanWrongKeyError = 250;
            this.etbSelfScanTime._TrackbarBackColorError = Color.AliceBlue;
            this.etbSelfScanTime._TrackbarBackColorNoError = Color.AliceBlue;
            this.etbSelfScanTime.BackColor = Color.AliceBlue;
            this.etbSelfScanTime.Enabled = false;
            this.etbSelfScanTime.Location = new Point(577, 26);
            this.etbSelfScanTime.Margin = new Padding(5);
            this.etbSelfScanTime.MinimumSize = new Size(72, 90);
            this.etbSelfScanTime.Name = "etbSelfScanTime";
            this.etbSelfScanTime.ReadOnly = false;
            this.etbSelfScanTime.Size = new Size(122, 102);
            this.etbSelfScanTime.TabIndex = 10;
            this.etbSelfScanTime.TrackbarValue = 32;
            this.etbSelfScanTime.ValidatingOnScroll = false;
            this.etbSelfScanTime.EventValidUserInput += this.EtbSelfScanTime_EventValidUserInput;
            // 
            // tbTouchUI
            // 
            this.tbTouchUI.BackColor = Color.AliceBlue;
            this.tbTouchUI.Controls.Add(this.etcTouchLINParameter);
            this.tbTouchUI.Location = new Point(29, 4);
            this.tbTouchUI.Name = "tbTouchUI";
            this.tbTouchUI.Size = new Size(1020, 262);
            this.tbTouchUI.TabIndex = 1;
            this.tbTouchUI.Text = "Touch UI";
            // 
            // etcTouchLINParameter
            // 
            this.etcTouchLINParameter._DrawBorder = true;
            this.etcTouchLINParameter._ImproveTabSize = true;
            this.etcTouchLINParameter._SelectedFont = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.etcTouchLINParameter._SelectedTabColor = Color.Silver;
            this.etcTouchLINParameter.Controls.Add(this.tbGeneralParameter);
            this.etcTouchLINParameter.Controls.Add(this.tbCapsense);
            this.etcTouchLINParameter.Controls.Add(this.tbGestureArea);
            this.etcTouchLINParameter.Controls.Add(this.tbCorrectionFactWidget0);
            this.etcTouchLINParameter.Controls.Add(this.tbCorrectionFactWidget1);
            this.etcTouchLINParameter.Dock = DockStyle.Fill;
            this.etcTouchLINParameter.DrawMode = TabDrawMode.OwnerDrawFixed;
            this.etcTouchLINParameter.Location = new Point(0, 0);
            this.etcTouchLINParameter.Name = "etcTouchLINParameter";
            this.etcTouchLINParameter.SelectedIndex = 0;
            this.etcTouchLINParameter.Size = new Size(1020, 262);
            this.etcTouchLINParameter.TabIndex = 0;
            // 
            // tbGeneralParameter
            // 
            this.tbGeneralParameter.BackColor = Color.AliceBlue;
            this.tbGeneralParameter.Controls.Add(this.gbKeylock_TOUCHUI);
            this.tbGeneralParameter.Controls.Add(this.lblTOUCH_UI_Info);
            this.tbGeneralParameter.Controls.Add(this.gbLINNoiseThreshold);
            this.tbGeneralParameter.Controls.Add(this.gbLINLEDIntensity);
            this.tbGeneralParameter.Controls.Add(this.groupBox1);
            this.tbGeneralParameter.Controls.Add(this.gbLINActivityTimeOut);
            this.tbGeneralParameter.Location = new Point(4, 25);
            this.tbGeneralParameter.Name = "tbGeneralParameter";
            this.tbGeneralParameter.Padding = new Padding(3);
            this.tbGeneralParameter.Size = new Size(1012, 233);
            this.tbGeneralParameter.TabIndex = 0;
            this.tbGeneralParameter.Text = "General";
            // 
            // gbKeylock_TOUCHUI
            // 
            this.gbKeylock_TOUCHUI.BackColor = Color.AliceBlue;
            this.gbKeylock_TOUCHUI.Controls.Add(this.rbKeyLockDisabled_TOUCHUI);
            this.gbKeylock_TOUCHUI.Controls.Add(this.rbKeyLockEnabled_TOUCHUI);
            this.gbKeylock_TOUCHUI.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.gbKeylock_TOUCHUI.Location = new Point(364, 157);
            this.gbKeylock_TOUCHUI.Name = "gbKeylock_TOUCHUI";
            this.gbKeylock_TOUCHUI.Size = new Size(150, 67);
            this.gbKeylock_TOUCHUI.TabIndex = 86;
            this.gbKeylock_TOUCHUI.TabStop = false;
            this.gbKeylock_TOUCHUI.Text = "KeyLock";
            // 
            // rbKeyLockDisabled_TOUCHUI
            // 
            this.rbKeyLockDisabled_TOUCHUI.AutoSize = true;
            this.rbKeyLockDisabled_TOUCHUI.Font = new Font("Microsoft Sans Serif", 9f, FontStyle.Bold, GraphicsUnit.Point, 0);
            this.rbKeyLockDisabled_TOUCHUI.Location = new Point(7, 38);
            this.rbKeyLockDisabled_TOUCHUI.Name = "rbKeyLockDisabled_TOUCHUI";
            this.rbKeyLockDisabled_TOUCHUI.Size = new Size(82, 19);
            this.rbKeyLockDisabled_TOUCHUI.TabIndex = 1;
            this.rbKeyLockDisabled_TOUCHUI.TabStop = true;
            this.rbKeyLockDisabled_TOUCHUI.Text = "Disabled";
            this.rbKeyLockDisabled_TOUCHUI.UseVisualStyleBackColor = true;
            // 
            // rbKeyLockEnabled_TOUCHUI
            // 
            this.rbKeyLockEnabled_TOUCHUI.AutoSize = true;
            this.rbKeyLockEnabled_TOUCHUI.Checked = true;
            this.rbKeyLockEnabled_TOUCHUI.Font = new Font("Microsoft Sans Serif", 9f, FontStyle.Bold, GraphicsUnit.Point, 0);
            this.rbKeyLockEnabled_TOUCHUI.Location = new Point(7, 16);
            this.rbKeyLockEnabled_TOUCHUI.Name = "rbKeyLockEnabled_TOUCHUI";
            this.rbKeyLockEnabled_TOUCHUI.Size = new Size(78, 19);
            this.rbKeyLockEnabled_TOUCHUI.TabIndex = 0;
            this.rbKeyLockEnabled_TOUCHUI.TabStop = true;
            this.rbKeyLockEnabled_TOUCHUI.Text = "Enabled";
            this.rbKeyLockEnabled_TOUCHUI.UseVisualStyleBackColor = true;
            // 
            // lblTOUCH_UI_Info
            // 
            this.lblTOUCH_UI_Info.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold, GraphicsUnit.Point, 0);
            this.lblTOUCH_UI_Info.ForeColor = Color.Red;
            this.lblTOUCH_UI_Info.Location = new Point(812, 13);
            this.lblTOUCH_UI_Info.Name = "lblTOUCH_UI_Info";
            this.lblTOUCH_UI_Info.Size = new Size(197, 64);
            this.lblTOUCH_UI_Info.TabIndex = 85;
            this.lblTOUCH_UI_Info.Text = "Supported Parameter Structure:\r\n\r\nConfig Rev. 2.x.0 for FW 2.x.\r\n                  1.7.0 " +
    "for FW 2.0.0 \r\n                  1.5.0 for FW 0.18.0";
            // 
            // gbLINNoiseThreshold
            // 
            this.gbLINNoiseThreshold.Controls.Add(this.lblNoiseThresholdWidget1_1000MHz);
            this.gbLINNoiseThreshold.Controls.Add(this.etbNoiseThresholdWidget1_1000kHz);
            this.gbLINNoiseThreshold.Controls.Add(this.etbNoiseThresholdWidget0_750kHz);
            this.gbLINNoiseThreshold.Controls.Add(this.etbNoiseThresholdWidget0_1000kHz);
            this.gbLINNoiseThreshold.Controls.Add(this.lblNoiseThresholdWidget0_750MHz);
            this.gbLINNoiseThreshold.Controls.Add(this.lblNoiseThresholdWidget0_1000MHz);
            this.gbLINNoiseThreshold.Controls.Add(this.lblNoiseThresholdWidget1_750MHz);
            this.gbLINNoiseThreshold.Controls.Add(this.etbNoiseThresholdWidget1_750kHz);
            this.gbLINNoiseThreshold.Location = new Point(708, 79);
            this.gbLINNoiseThreshold.Name = "gbLINNoiseThreshold";
            this.gbLINNoiseThreshold.Size = new Size(230, 150);
            this.gbLINNoiseThreshold.TabIndex = 80;
            this.gbLINNoiseThreshold.TabStop = false;
            this.gbLINNoiseThreshold.Text = "Noise Threshold";
            // 
            // lblNoiseThresholdWidget1_1000MHz
            // 
            this.lblNoiseThresholdWidget1_1000MHz.AutoSize = true;
            this.lblNoiseThresholdWidget1_1000MHz.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblNoiseThresholdWidget1_1000MHz.Location = new Point(121, 98);
            this.lblNoiseThresholdWidget1_1000MHz.Name = "lblNoiseThresholdWidget1_1000MHz";
            this.lblNoiseThresholdWidget1_1000MHz.Size = new Size(105, 13);
            this.lblNoiseThresholdWidget1_1000MHz.TabIndex = 79;
            this.lblNoiseThresholdWidget1_1000MHz.Text = "Widget 1 - 1000 kHz";
            // 
            // etbNoiseThresholdWidget1_1000kHz
            // 
            this.etbNoiseThresholdWidget1_1000kHz._AllowNegative = false;
            this.etbNoiseThresholdWidget1_1000kHz._BackColorError = Color.OrangeRed;
            this.etbNoiseThresholdWidget1_1000kHz._BackColorNegativ = Color.LightBlue;
            this.etbNoiseThresholdWidget1_1000kHz._BackColorNoError = Color.White;
            this.etbNoiseThresholdWidget1_1000kHz._BinaryDigits = -1;
            this.etbNoiseThresholdWidget1_1000kHz._BinarySpaceCharDividerPosition = 8;
            this.etbNoiseThresholdWidget1_1000kHz._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbNoiseThresholdWidget1_1000kHz._InputDataType = UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbNoiseThresholdWidget1_1000kHz._MaxValue = 65535D;
            this.etbNoiseThresholdWidget1_1000kHz._MinValue = 0D;
            this.etbNoiseThresholdWidget1_1000kHz._NumericPrecision = 0;
            this.etbNoiseThresholdWidget1_1000kHz._RoundValue = 0;
            this.etbNoiseThresholdWidget1_1000kHz._TimeSpanWrongKeyError = 250;
            this.etbNoiseThresholdWidget1_1000kHz._UseNumberFormatGroupSeparator = true;
            this.etbNoiseThresholdWidget1_1000kHz.BackColor = Color.White;
            this.etbNoiseThresholdWidget1_1000kHz.Font = new Font("Microsoft Sans Serif", 8.25f);
            this.etbNoiseThresholdWidget1_1000kHz.Location = new Point(121, 118);
            this.etbNoiseThresholdWidget1_1000kHz.Name = "etbNoiseThresholdWidget1_1000kHz";
            this.etbNoiseThresholdWidget1_1000kHz.ShowLeadingZeroesForHex = false;
            this.etbNoiseThresholdWidget1_1000kHz.Size = new Size(100, 20);
            this.etbNoiseThresholdWidget1_1000kHz.TabIndex = 82;
            this.etbNoiseThresholdWidget1_1000kHz.Text = "0";
            this.etbNoiseThresholdWidget1_1000kHz.TextAlign = HorizontalAlignment.Right;
            // 
            // etbNoiseThresholdWidget0_750kHz
            // 
            this.etbNoiseThresholdWidget0_750kHz._AllowNegative = false;
            this.etbNoiseThresholdWidget0_750kHz._BackColorError = Color.OrangeRed;
            this.etbNoiseThresholdWidget0_750kHz._BackColorNegativ = Color.LightBlue;
            this.etbNoiseThresholdWidget0_750kHz._BackColorNoError = Color.White;
            this.etbNoiseThresholdWidget0_750kHz._BinaryDigits = -1;
            this.etbNoiseThresholdWidget0_750kHz._BinarySpaceCharDividerPosition = 8;
            this.etbNoiseThresholdWidget0_750kHz._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbNoiseThresholdWidget0_750kHz._InputDataType = UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbNoiseThresholdWidget0_750kHz._MaxValue = 65535D;
            this.etbNoiseThresholdWidget0_750kHz._MinValue = 0D;
            this.etbNoiseThresholdWidget0_750kHz._NumericPrecision = 0;
            this.etbNoiseThresholdWidget0_750kHz._RoundValue = 0;
            this.etbNoiseThresholdWidget0_750kHz._TimeSpanWrongKeyError = 250;
            this.etbNoiseThresholdWidget0_750kHz._UseNumberFormatGroupSeparator = true;
            this.etbNoiseThresholdWidget0_750kHz.BackColor = Color.White;
            this.etbNoiseThresholdWidget0_750kHz.Font = new Font("Microsoft Sans Serif", 8.25f);
            this.etbNoiseThresholdWidget0_750kHz.Location = new Point(7, 42);
            this.etbNoiseThresholdWidget0_750kHz.Name = "etbNoiseThresholdWidget0_750kHz";
            this.etbNoiseThresholdWidget0_750kHz.ShowLeadingZeroesForHex = false;
            this.etbNoiseThresholdWidget0_750kHz.Size = new Size(100, 20);
            this.etbNoiseThresholdWidget0_750kHz.TabIndex = 79;
            this.etbNoiseThresholdWidget0_750kHz.Text = "0";
            this.etbNoiseThresholdWidget0_750kHz.TextAlign = HorizontalAlignment.Right;
            // 
            // etbNoiseThresholdWidget0_1000kHz
            // 
            this.etbNoiseThresholdWidget0_1000kHz._AllowNegative = false;
            this.etbNoiseThresholdWidget0_1000kHz._BackColorError = Color.OrangeRed;
            this.etbNoiseThresholdWidget0_1000kHz._BackColorNegativ = Color.LightBlue;
            this.etbNoiseThresholdWidget0_1000kHz._BackColorNoError = Color.White;
            this.etbNoiseThresholdWidget0_1000kHz._BinaryDigits = -1;
            this.etbNoiseThresholdWidget0_1000kHz._BinarySpaceCharDividerPosition = 8;
            this.etbNoiseThresholdWidget0_1000kHz._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbNoiseThresholdWidget0_1000kHz._InputDataType = UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbNoiseThresholdWidget0_1000kHz._MaxValue = 65535D;
            this.etbNoiseThresholdWidget0_1000kHz._MinValue = 0D;
            this.etbNoiseThresholdWidget0_1000kHz._NumericPrecision = 0;
            this.etbNoiseThresholdWidget0_1000kHz._RoundValue = 0;
            this.etbNoiseThresholdWidget0_1000kHz._TimeSpanWrongKeyError = 250;
            this.etbNoiseThresholdWidget0_1000kHz._UseNumberFormatGroupSeparator = true;
            this.etbNoiseThresholdWidget0_1000kHz.BackColor = Color.White;
            this.etbNoiseThresholdWidget0_1000kHz.Font = new Font("Microsoft Sans Serif", 8.25f);
            this.etbNoiseThresholdWidget0_1000kHz.Location = new Point(7, 118);
            this.etbNoiseThresholdWidget0_1000kHz.Name = "etbNoiseThresholdWidget0_1000kHz";
            this.etbNoiseThresholdWidget0_1000kHz.ShowLeadingZeroesForHex = false;
            this.etbNoiseThresholdWidget0_1000kHz.Size = new Size(100, 20);
            this.etbNoiseThresholdWidget0_1000kHz.TabIndex = 81;
            this.etbNoiseThresholdWidget0_1000kHz.Text = "0";
            this.etbNoiseThresholdWidget0_1000kHz.TextAlign = HorizontalAlignment.Right;
            // 
            // lblNoiseThresholdWidget0_750MHz
            // 
            this.lblNoiseThresholdWidget0_750MHz.AutoSize = true;
            this.lblNoiseThresholdWidget0_750MHz.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblNoiseThresholdWidget0_750MHz.Location = new Point(7, 22);
            this.lblNoiseThresholdWidget0_750MHz.Name = "lblNoiseThresholdWidget0_750MHz";
            this.lblNoiseThresholdWidget0_750MHz.Size = new Size(99, 13);
            this.lblNoiseThresholdWidget0_750MHz.TabIndex = 73;
            this.lblNoiseThresholdWidget0_750MHz.Text = "Widget 0 - 750 kHz";
            // 
            // lblNoiseThresholdWidget0_1000MHz
            // 
            this.lblNoiseThresholdWidget0_1000MHz.AutoSize = true;
            this.lblNoiseThresholdWidget0_1000MHz.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblNoiseThresholdWidget0_1000MHz.Location = new Point(7, 98);
            this.lblNoiseThresholdWidget0_1000MHz.Name = "lblNoiseThresholdWidget0_1000MHz";
            this.lblNoiseThresholdWidget0_1000MHz.Size = new Size(105, 13);
            this.lblNoiseThresholdWidget0_1000MHz.TabIndex = 77;
            this.lblNoiseThresholdWidget0_1000MHz.Text = "Widget 0 - 1000 kHz";
            // 
            // lblNoiseThresholdWidget1_750MHz
            // 
            this.lblNoiseThresholdWidget1_750MHz.AutoSize = true;
            this.lblNoiseThresholdWidget1_750MHz.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblNoiseThresholdWidget1_750MHz.Location = new Point(121, 22);
            this.lblNoiseThresholdWidget1_750MHz.Name = "lblNoiseThresholdWidget1_750MHz";
            this.lblNoiseThresholdWidget1_750MHz.Size = new Size(99, 13);
            this.lblNoiseThresholdWidget1_750MHz.TabIndex = 75;
            this.lblNoiseThresholdWidget1_750MHz.Text = "Widget 1 - 750 kHz";
            // 
            // etbNoiseThresholdWidget1_750kHz
            // 
            this.etbNoiseThresholdWidget1_750kHz._AllowNegative = false;
            this.etbNoiseThresholdWidget1_750kHz._BackColorError = Color.OrangeRed;
            this.etbNoiseThresholdWidget1_750kHz._BackColorNegativ = Color.LightBlue;
            this.etbNoiseThresholdWidget1_750kHz._BackColorNoError = Color.White;
            this.etbNoiseThresholdWidget1_750kHz._BinaryDigits = -1;
            this.etbNoiseThresholdWidget1_750kHz._BinarySpaceCharDividerPosition = 8;
            this.etbNoiseThresholdWidget1_750kHz._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbNoiseThresholdWidget1_750kHz._InputDataType = UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbNoiseThresholdWidget1_750kHz._MaxValue = 65535D;
            this.etbNoiseThresholdWidget1_750kHz._MinValue = 0D;
            this.etbNoiseThresholdWidget1_750kHz._NumericPrecision = 0;
            this.etbNoiseThresholdWidget1_750kHz._RoundValue = 0;
            this.etbNoiseThresholdWidget1_750kHz._TimeSpanWrongKeyError = 250;
            this.etbNoiseThresholdWidget1_750kHz._UseNumberFormatGroupSeparator = true;
            this.etbNoiseThresholdWidget1_750kHz.BackColor = Color.White;
            this.etbNoiseThresholdWidget1_750kHz.Font = new Font("Microsoft Sans Serif", 8.25f);
            this.etbNoiseThresholdWidget1_750kHz.Location = new Point(121, 42);
            this.etbNoiseThresholdWidget1_750kHz.Name = "etbNoiseThresholdWidget1_750kHz";
            this.etbNoiseThresholdWidget1_750kHz.ShowLeadingZeroesForHex = false;
            this.etbNoiseThresholdWidget1_750kHz.Size = new Size(100, 20);
            this.etbNoiseThresholdWidget1_750kHz.TabIndex = 80;
            this.etbNoiseThresholdWidget1_750kHz.Text = "0";
            this.etbNoiseThresholdWidget1_750kHz.TextAlign = HorizontalAlignment.Right;
            // 
            // gbLINLEDIntensity
            // 
            this.gbLINLEDIntensity.Controls.Add(this.etbLedInitialIntensity);
            this.gbLINLEDIntensity.Controls.Add(this.etblblLedIntensityPercentageBoosted);
            this.gbLINLEDIntensity.Controls.Add(this.lblLedInitialIntensity);
            this.gbLINLEDIntensity.Controls.Add(this.lblLedIntensitypercentageBoosted);
            this.gbLINLEDIntensity.Controls.Add(this.lblLedIntensityPercentage);
            this.gbLINLEDIntensity.Controls.Add(this.etbLedIntensityPercentage);
            this.gbLINLEDIntensity.Location = new Point(6, 156);
            this.gbLINLEDIntensity.Name = "gbLINLEDIntensity";
            this.gbLINLEDIntensity.Size = new Size(352, 74);
            this.gbLINLEDIntensity.TabIndex = 79;
            this.gbLINLEDIntensity.TabStop = false;
            this.gbLINLEDIntensity.Text = "LED Intensity";
            // 
            // etbLedInitialIntensity
            // 
            this.etbLedInitialIntensity._AllowNegative = false;
            this.etbLedInitialIntensity._BackColorError = Color.OrangeRed;
            this.etbLedInitialIntensity._BackColorNegativ = Color.LightBlue;
            this.etbLedInitialIntensity._BackColorNoError = Color.White;
            this.etbLedInitialIntensity._BinaryDigits = -1;
            this.etbLedInitialIntensity._BinarySpaceCharDividerPosition = 8;
            this.etbLedInitialIntensity._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbLedInitialIntensity._InputDataType = UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbLedInitialIntensity._MaxValue = 65535D;
            this.etbLedInitialIntensity._MinValue = 0D;
            this.etbLedInitialIntensity._NumericPrecision = 0;
            this.etbLedInitialIntensity._RoundValue = 0;
            this.etbLedInitialIntensity._TimeSpanWrongKeyError = 250;
            this.etbLedInitialIntensity._UseNumberFormatGroupSeparator = true;
            this.etbLedInitialIntensity.BackColor = Color.White;
            this.etbLedInitialIntensity.Font = new Font("Microsoft Sans Serif", 8.25f);
            this.etbLedInitialIntensity.Location = new Point(7, 48);
            this.etbLedInitialIntensity.Name = "etbLedInitialIntensity";
            this.etbLedInitialIntensity.ShowLeadingZeroesForHex = false;
            this.etbLedInitialIntensity.Size = new Size(100, 20);
            this.etbLedInitialIntensity.TabIndex = 73;
            this.etbLedInitialIntensity.Text = "0";
            this.etbLedInitialIntensity.TextAlign = HorizontalAlignment.Right;
            // 
            // etblblLedIntensityPercentageBoosted
            // 
            this.etblblLedIntensityPercentageBoosted._AllowNegative = false;
            this.etblblLedIntensityPercentageBoosted._BackColorError = Color.OrangeRed;
            this.etblblLedIntensityPercentageBoosted._BackColorNegativ = Color.LightBlue;
            this.etblblLedIntensityPercentageBoosted._BackColorNoError = Color.White;
            this.etblblLedIntensityPercentageBoosted._BinaryDigits = -1;
            this.etblblLedIntensityPercentageBoosted._BinarySpaceCharDividerPosition = 8;
            this.etblblLedIntensityPercentageBoosted._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etblblLedIntensityPercentageBoosted._InputDataType = UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etblblLedIntensityPercentageBoosted._MaxValue = 65535D;
            this.etblblLedIntensityPercentageBoosted._MinValue = 0D;
            this.etblblLedIntensityPercentageBoosted._NumericPrecision = 0;
            this.etblblLedIntensityPercentageBoosted._RoundValue = 0;
            this.etblblLedIntensityPercentageBoosted._TimeSpanWrongKeyError = 250;
            this.etblblLedIntensityPercentageBoosted._UseNumberFormatGroupSeparator = true;
            this.etblblLedIntensityPercentageBoosted.BackColor = Color.White;
            this.etblblLedIntensityPercentageBoosted.Font = new Font("Microsoft Sans Serif", 8.25f);
            this.etblblLedIntensityPercentageBoosted.Location = new Point(237, 48);
            this.etblblLedIntensityPercentageBoosted.Name = "etblblLedIntensityPercentageBoosted";
            this.etblblLedIntensityPercentageBoosted.ShowLeadingZeroesForHex = false;
            this.etblblLedIntensityPercentageBoosted.Size = new Size(100, 20);
            this.etblblLedIntensityPercentageBoosted.TabIndex = 75;
            this.etblblLedIntensityPercentageBoosted.Text = "0";
            this.etblblLedIntensityPercentageBoosted.TextAlign = HorizontalAlignment.Right;
            // 
            // lblLedInitialIntensity
            // 
            this.lblLedInitialIntensity.AutoSize = true;
            this.lblLedInitialIntensity.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblLedInitialIntensity.Location = new Point(7, 28);
            this.lblLedInitialIntensity.Name = "lblLedInitialIntensity";
            this.lblLedInitialIntensity.Size = new Size(94, 13);
            this.lblLedInitialIntensity.TabIndex = 73;
            this.lblLedInitialIntensity.Text = "Led Initial Intensity";
            // 
            // lblLedIntensitypercentageBoosted
            // 
            this.lblLedIntensitypercentageBoosted.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblLedIntensitypercentageBoosted.Location = new Point(237, 19);
            this.lblLedIntensitypercentageBoosted.Name = "lblLedIntensitypercentageBoosted";
            this.lblLedIntensitypercentageBoosted.Size = new Size(108, 28);
            this.lblLedIntensitypercentageBoosted.TabIndex = 77;
            this.lblLedIntensitypercentageBoosted.Text = "Led Intensity Percentage Boosted";
            // 
            // lblLedIntensityPercentage
            // 
            this.lblLedIntensityPercentage.AutoSize = true;
            this.lblLedIntensityPercentage.Font = new Font("Microsoft Sans Serif", 8.249999f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lblLedIntensityPercentage.Location = new Point(121, 28);
            this.lblLedIntensityPercentage.Name = "lblLedIntensityPercentage";
            this.lblLedIntensityPercentage.Size = new Size(110, 13);
            this.lblLedIntensityPercentage.TabIndex = 75;
            this.lblLedIntensityPercentage.Text = "Led Intensity Percent.";
            // 
            // etbLedIntensityPercentage
            // 
            this.etbLedIntensityPercentage._AllowNegative = false;
            this.etbLedIntensityPercentage._BackColorError = Color.OrangeRed;
            this.etbLedIntensityPercentage._BackColorNegativ = Color.LightBlue;
            this.etbLedIntensityPercentage._BackColorNoError = Color.White;
            this.etbLedIntensityPercentage._BinaryDigits = -1;
            this.etbLedIntensityPercentage._BinarySpaceCharDividerPosition = 8;
            this.etbLedIntensityPercentage._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbLedIntensityPercentage._InputDataType = UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbLedIntensityPercentage._MaxValue = 65535D;
            this.etbLedIntensityPercentage._MinValue = 0D;
            this.etbLedIntensityPercentage._NumericPrecision = 0;
            this.etbLedIntensityPercentage._RoundValue = 0;
            this.etbLedIntensityPercentage._TimeSpanWrongKeyError = 250;
            this.etbLedIntensityPercentage._UseNumberFormatGroupSeparator = true;
            this.etbLedIntensityPercentage.BackColor = Color.White;
            this.etbLedIntensityPercentage.Font = new Font("Microsoft Sans Serif", 8.25f);
            this.etbLedIntensityPercentage.Location = new Point(121, 48);
            this.etbLedIntensityPercentage.Name = "etbLedIntensityPercentage";
            this.etbLedIntensityPercentage.ShowLeadingZeroesForHex = false;
            this.etbLedIntensityPercentage.Size = new Size(100, 20);
            this.etbLedIntensityPercentage.TabIndex = 74;
            this.etbLedIntensityPercentage.Text = "0";
            this.etbLedIntensityPercentage.TextAlign = HorizontalAlignment.Right;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.etbKeyboardTimeoutMicroswitchTouchAllowed);
            this.groupBox1.Controls.Add(this.etbVirtualEnduranceKeyTimeout);
            this.groupBox1.Controls.Add(this.etbKeyboardTimeoutTouchHovering);
            this.groupBox1.Controls.Add(this.etbKeyboardTimeoutLongClick);
            this.groupBox1.Controls.Add(this.etbVirtualSKeyTimeout);
            this.groupBox1.Controls.Add(this.etbKeyboardTimeoutMultiClick);
            this.groupBox1.Controls.Add(this.lblVirtualSKeyTimeout);
            this.groupBox1.Controls.Add(this.lblKeyboardTimeoutMultiClick);
            this.groupBox1.Controls.Add(this.lblVirtualEnduranceKeyTimeout);
            this.groupBox1.Controls.Add(this.lblKeyboardTimeoutLongClick);
            this.groupBox1.Controls.Add(this.lblKeyboardTimeoutTouchHovering);
            this.groupBox1.Controls.Add(this.lblKeyboardTimeoutMicroswitchTouchAllowed);
            this.groupBox1.Location = new Point(6, 79);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new Size(691, 74);
            this.groupBox1.TabIndex = 71;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Keyboard Timeout";
            // 
            // etbKeyboardTimeoutMicroswitchTouchAllowed
            // 
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._AllowNegative = false;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._BackColorError = Color.OrangeRed;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._BackColorNegativ = Color.LightBlue;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._BackColorNoError = Color.White;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._BinaryDigits = -1;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._BinarySpaceCharDividerPosition = 8;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._InputDataType = UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._MaxValue = 65535D;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._MinValue = 0D;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._NumericPrecision = 0;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._RoundValue = 0;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._TimeSpanWrongKeyError = 250;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed._UseNumberFormatGroupSeparator = true;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed.BackColor = Color.White;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed.Font = new Font("Microsoft Sans Serif", 8.25f);
            this.etbKeyboardTimeoutMicroswitchTouchAllowed.Location = new Point(349, 42);
            this.etbKeyboardTimeoutMicroswitchTouchAllowed.Name = "etbKeyboardTimeoutMicroswitchTouchAllowed";
            this.etbKeyboardTimeoutMicroswitchTouchAllowed.ShowLeadingZeroesForHex = false;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed.Size = new Size(100, 20);
            this.etbKeyboardTimeoutMicroswitchTouchAllowed.TabIndex = 70;
            this.etbKeyboardTimeoutMicroswitchTouchAllowed.Text = "0";
            this.etbKeyboardTimeoutMicroswitchTouchAllowed.TextAlign = HorizontalAlignment.Right;
            // 
            // etbVirtualEnduranceKeyTimeout
            // 
            this.etbVirtualEnduranceKeyTimeout._AllowNegative = false;
            this.etbVirtualEnduranceKeyTimeout._BackColorError = Color.OrangeRed;
            this.etbVirtualEnduranceKeyTimeout._BackColorNegativ = Color.LightBlue;
            this.etbVirtualEnduranceKeyTimeout._BackColorNoError = Color.White;
            this.etbVirtualEnduranceKeyTimeout._BinaryDigits = -1;
            this.etbVirtualEnduranceKeyTimeout._BinarySpaceCharDividerPosition = 8;
            this.etbVirtualEnduranceKeyTimeout._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbVirtualEnduranceKeyTimeout._InputDataType = UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbVirtualEnduranceKeyTimeout._MaxValue = 65535D;
            this.etbVirtualEnduranceKeyTimeout._MinValue = 0D;
            this.etbVirtualEnduranceKeyTimeout._NumericPrecision = 0;
            this.etbVirtualEnduranceKeyTimeout._RoundValue = 0;
            this.etbVirtualEnduranceKeyTimeout._TimeSpanWrongKeyError = 250;
            this.etbVirtualEnduranceKeyTimeout._UseNumberFormatGroupSeparator = true;
            this.etbVirtualEnduranceKeyTimeout.BackColor = Color.White;
            this.etbVirtualEnduranceKeyTimeout.Font = new Font("Microsoft Sans Serif", 8.25f);
            this.etbVirtualEnduranceKeyTimeout.Location = new Point(578, 42);
            this.etbVirtualEnduranceKeyTimeout.Name = "etbVirtualEnduranceKeyTimeout";
            this.etbVirtualEnduranceKeyTimeout.ShowLeadingZeroesForHex = false;
            this.etbVirtualEnduranceKeyTimeout.Size = new Size(100, 20);
            this.etbVirtualEnduranceKeyTimeout.TabIndex = 72;
            this.etbVirtualEnduranceKeyTimeout.Text = "0";
            this.etbVirtualEnduranceKeyTimeout.TextAlign = HorizontalAlignment.Right;
            // 
            // etbKeyboardTimeoutTouchHovering
            // 
            this.etbKeyboardTimeoutTouchHovering._AllowNegative = false;
            this.etbKeyboardTimeoutTouchHovering._BackColorError = Color.OrangeRed;
            this.etbKeyboardTimeoutTouchHovering._BackColorNegativ = Color.LightBlue;
            this.etbKeyboardTimeoutTouchHovering._BackColorNoError = Color.White;
            this.etbKeyboardTimeoutTouchHovering._BinaryDigits = -1;
            this.etbKeyboardTimeoutTouchHovering._BinarySpaceCharDividerPosition = 8;
            this.etbKeyboardTimeoutTouchHovering._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbKeyboardTimeoutTouchHovering._InputDataType = UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbKeyboardTimeoutTouchHovering._MaxValue = 65535D;
            this.etbKeyboardTimeoutTouchHovering._MinValue = 0D;
            this.etbKeyboardTimeoutTouchHovering._NumericPrecision = 0;
            this.etbKeyboardTimeoutTouchHovering._RoundValue = 0;
            this.etbKeyboardTimeoutTouchHovering._TimeSpanWrongKeyError = 250;
            this.etbKeyboardTimeoutTouchHovering._UseNumberFormatGroupSeparator = true;
            this.etbKeyboardTimeoutTouchHovering.BackColor = Color.White;
            this.etbKeyboardTimeoutTouchHovering.Font = new Font("Microsoft Sans Serif", 8.25f);
            this.etbKeyboardTimeoutTouchHovering.Location = new Point(237, 42);
            this.etbKeyboardTimeoutTouchHovering.Name = "etbKeyboardTimeoutTouchHovering";
            this.etbKeyboardTimeoutTouchHovering.ShowLeadingZeroesForHex = false;
            this.etbKeyboardTimeoutTouchHovering.Size = new Size(100, 20);
            this.etbKeyboardTimeoutTouchHovering.TabIndex = 69;
            this.etbKeyboardTimeoutTouchHovering.Text = "0";
            this.etbKeyboardTimeoutTouchHovering.TextAlign = HorizontalAlignment.Right;
            // 
            // etbKeyboardTimeoutLongClick
            // 
            this.etbKeyboardTimeoutLongClick._AllowNegative = false;
            this.etbKeyboardTimeoutLongClick._BackColorError = Color.OrangeRed;
            this.etbKeyboardTimeoutLongClick._BackColorNegativ = Color.LightBlue;
            this.etbKeyboardTimeoutLongClick._BackColorNoError = Color.White;
            this.etbKeyboardTimeoutLongClick._BinaryDigits = -1;
            this.etbKeyboardTimeoutLongClick._BinarySpaceCharDividerPosition = 8;
            this.etbKeyboardTimeoutLongClick._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbKeyboardTimeoutLongClick._InputDataType = UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbKeyboardTimeoutLongClick._MaxValue = 65535D;
            this.etbKeyboardTimeoutLongClick._MinValue = 0D;
            this.etbKeyboardTimeoutLongClick._NumericPrecision = 0;
            this.etbKeyboardTimeoutLongClick._RoundValue = 0;
        }
    }
}
