using GarroVik.UserControls.EnhancedDrawingArea;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace GarroVik.HSTouchTool
{
    public partial class FrmMain : GarroVik.UserControls.clsDPIAwarenessForm, GarroVik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea.IForm
    {
        // Methods(p)
#region Methods(p)

        private void InitializeComponentPart5()
        {
            this.etbRealStateHistoryLength._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbRealStateHistoryLength._BackColorNoError = System.Drawing.Color.White;
            this.etbRealStateHistoryLength._BinaryDigits = -1;
            this.etbRealStateHistoryLength._BinarySpaceCharDividerPosition = 8;
            this.etbRealStateHistoryLength._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbRealStateHistoryLength._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbRealStateHistoryLength._MaxValue = 255D;
            this.etbRealStateHistoryLength._MinValue = 0D;
            this.etbRealStateHistoryLength._NumericPrecision = 0;
            this.etbRealStateHistoryLength._RoundValue = 0;
            this.etbRealStateHistoryLength._TimeSpanWrongKeyError = 250;
            this.etbRealStateHistoryLength._UseNumberFormatGroupSeparator = true;
            this.etbRealStateHistoryLength.BackColor = System.Drawing.Color.White;
            this.etbRealStateHistoryLength.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbRealStateHistoryLength.Location = new System.Drawing.Point(467, 38);
            this.etbRealStateHistoryLength.Name = "etbRealStateHistoryLength";
            this.etbRealStateHistoryLength.ShowLeadingZeroesForHex = false;
            this.etbRealStateHistoryLength.Size = new System.Drawing.Size(100, 20);
            this.etbRealStateHistoryLength.TabIndex = 64;
            this.etbRealStateHistoryLength.Text = "1";
            this.etbRealStateHistoryLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbAboveThresholdHistoryLength
            // 
            this.etbAboveThresholdHistoryLength._AllowNegative = false;
            this.etbAboveThresholdHistoryLength._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbAboveThresholdHistoryLength._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbAboveThresholdHistoryLength._BackColorNoError = System.Drawing.Color.White;
            this.etbAboveThresholdHistoryLength._BinaryDigits = -1;
            this.etbAboveThresholdHistoryLength._BinarySpaceCharDividerPosition = 8;
            this.etbAboveThresholdHistoryLength._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbAboveThresholdHistoryLength._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbAboveThresholdHistoryLength._MaxValue = 255D;
            this.etbAboveThresholdHistoryLength._MinValue = 0D;
            this.etbAboveThresholdHistoryLength._NumericPrecision = 0;
            this.etbAboveThresholdHistoryLength._RoundValue = 0;
            this.etbAboveThresholdHistoryLength._TimeSpanWrongKeyError = 250;
            this.etbAboveThresholdHistoryLength._UseNumberFormatGroupSeparator = true;
            this.etbAboveThresholdHistoryLength.BackColor = System.Drawing.Color.White;
            this.etbAboveThresholdHistoryLength.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbAboveThresholdHistoryLength.Location = new System.Drawing.Point(C_CRITICAL_NUMBER_OF_BUTTONS, 38);
            this.etbAboveThresholdHistoryLength.Name = "etbAboveThresholdHistoryLength";
            this.etbAboveThresholdHistoryLength.ShowLeadingZeroesForHex = false;
            this.etbAboveThresholdHistoryLength.Size = new System.Drawing.Size(100, 20);
            this.etbAboveThresholdHistoryLength.TabIndex = 60;
            this.etbAboveThresholdHistoryLength.Text = "1";
            this.etbAboveThresholdHistoryLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbMinAboveThresholdHystBitCnt
            // 
            this.etbMinAboveThresholdHystBitCnt._AllowNegative = false;
            this.etbMinAboveThresholdHystBitCnt._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbMinAboveThresholdHystBitCnt._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbMinAboveThresholdHystBitCnt._BackColorNoError = System.Drawing.Color.White;
            this.etbMinAboveThresholdHystBitCnt._BinaryDigits = -1;
            this.etbMinAboveThresholdHystBitCnt._BinarySpaceCharDividerPosition = 8;
            this.etbMinAboveThresholdHystBitCnt._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbMinAboveThresholdHystBitCnt._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbMinAboveThresholdHystBitCnt._MaxValue = 255D;
            this.etbMinAboveThresholdHystBitCnt._MinValue = 0D;
            this.etbMinAboveThresholdHystBitCnt._NumericPrecision = 0;
            this.etbMinAboveThresholdHystBitCnt._RoundValue = 0;
            this.etbMinAboveThresholdHystBitCnt._TimeSpanWrongKeyError = 250;
            this.etbMinAboveThresholdHystBitCnt._UseNumberFormatGroupSeparator = true;
            this.etbMinAboveThresholdHystBitCnt.BackColor = System.Drawing.Color.White;
            this.etbMinAboveThresholdHystBitCnt.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbMinAboveThresholdHystBitCnt.Location = new System.Drawing.Point(354, 38);
            this.etbMinAboveThresholdHystBitCnt.Name = "etbMinAboveThresholdHystBitCnt";
            this.etbMinAboveThresholdHystBitCnt.ShowLeadingZeroesForHex = false;
            this.etbMinAboveThresholdHystBitCnt.Size = new System.Drawing.Size(100, 20);
            this.etbMinAboveThresholdHystBitCnt.TabIndex = 63;
            this.etbMinAboveThresholdHystBitCnt.Text = "1";
            this.etbMinAboveThresholdHystBitCnt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblRealStateHistoryLength
            // 
            this.lblRealStateHistoryLength.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblRealStateHistoryLength.Location = new System.Drawing.Point(464, 7);
            this.lblRealStateHistoryLength.Name = "lblRealStateHistoryLength";
            this.lblRealStateHistoryLength.Size = new System.Drawing.Size(90, C_MAX_NUMBER_OF_BUTTONS);
            this.lblRealStateHistoryLength.TabIndex = 60;
            this.lblRealStateHistoryLength.Text = "Real State\r\nHistory Length";
            // 
            // etbMinAboveThresholdHistoryBitCnt
            // 
            this.etbMinAboveThresholdHistoryBitCnt._AllowNegative = false;
            this.etbMinAboveThresholdHistoryBitCnt._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbMinAboveThresholdHistoryBitCnt._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbMinAboveThresholdHistoryBitCnt._BackColorNoError = System.Drawing.Color.White;
            this.etbMinAboveThresholdHistoryBitCnt._BinaryDigits = -1;
            this.etbMinAboveThresholdHistoryBitCnt._BinarySpaceCharDividerPosition = 8;
            this.etbMinAboveThresholdHistoryBitCnt._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbMinAboveThresholdHistoryBitCnt._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbMinAboveThresholdHistoryBitCnt._MaxValue = 255D;
            this.etbMinAboveThresholdHistoryBitCnt._MinValue = 0D;
            this.etbMinAboveThresholdHistoryBitCnt._NumericPrecision = 0;
            this.etbMinAboveThresholdHistoryBitCnt._RoundValue = 0;
            this.etbMinAboveThresholdHistoryBitCnt._TimeSpanWrongKeyError = 250;
            this.etbMinAboveThresholdHistoryBitCnt._UseNumberFormatGroupSeparator = true;
            this.etbMinAboveThresholdHistoryBitCnt.BackColor = System.Drawing.Color.White;
            this.etbMinAboveThresholdHistoryBitCnt.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbMinAboveThresholdHistoryBitCnt.Location = new System.Drawing.Point(126, 38);
            this.etbMinAboveThresholdHistoryBitCnt.Name = "etbMinAboveThresholdHistoryBitCnt";
            this.etbMinAboveThresholdHistoryBitCnt.ShowLeadingZeroesForHex = false;
            this.etbMinAboveThresholdHistoryBitCnt.Size = new System.Drawing.Size(100, 20);
            this.etbMinAboveThresholdHistoryBitCnt.TabIndex = 61;
            this.etbMinAboveThresholdHistoryBitCnt.Text = "1";
            this.etbMinAboveThresholdHistoryBitCnt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbAboveThresholdHystHistoryLength
            // 
            this.etbAboveThresholdHystHistoryLength._AllowNegative = false;
            this.etbAboveThresholdHystHistoryLength._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbAboveThresholdHystHistoryLength._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbAboveThresholdHystHistoryLength._BackColorNoError = System.Drawing.Color.White;
            this.etbAboveThresholdHystHistoryLength._BinaryDigits = -1;
            this.etbAboveThresholdHystHistoryLength._BinarySpaceCharDividerPosition = 8;
            this.etbAboveThresholdHystHistoryLength._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbAboveThresholdHystHistoryLength._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbAboveThresholdHystHistoryLength._MaxValue = 255D;
            this.etbAboveThresholdHystHistoryLength._MinValue = 0D;
            this.etbAboveThresholdHystHistoryLength._NumericPrecision = 0;
            this.etbAboveThresholdHystHistoryLength._RoundValue = 0;
            this.etbAboveThresholdHystHistoryLength._TimeSpanWrongKeyError = 250;
            this.etbAboveThresholdHystHistoryLength._UseNumberFormatGroupSeparator = true;
            this.etbAboveThresholdHystHistoryLength.BackColor = System.Drawing.Color.White;
            this.etbAboveThresholdHystHistoryLength.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbAboveThresholdHystHistoryLength.Location = new System.Drawing.Point(242, 38);
            this.etbAboveThresholdHystHistoryLength.Name = "etbAboveThresholdHystHistoryLength";
            this.etbAboveThresholdHystHistoryLength.ShowLeadingZeroesForHex = false;
            this.etbAboveThresholdHystHistoryLength.Size = new System.Drawing.Size(100, 20);
            this.etbAboveThresholdHystHistoryLength.TabIndex = 62;
            this.etbAboveThresholdHystHistoryLength.Text = "2";
            this.etbAboveThresholdHystHistoryLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblMinAboveThresholdHystBitCnt
            // 
            this.lblMinAboveThresholdHystBitCnt.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMinAboveThresholdHystBitCnt.Location = new System.Drawing.Point(351, 7);
            this.lblMinAboveThresholdHystBitCnt.Name = "lblMinAboveThresholdHystBitCnt";
            this.lblMinAboveThresholdHystBitCnt.Size = new System.Drawing.Size(108, C_MAX_NUMBER_OF_BUTTONS);
            this.lblMinAboveThresholdHystBitCnt.TabIndex = 59;
            this.lblMinAboveThresholdHystBitCnt.Text = "Min Above Threshold\r\nHyst Bit Cnt";
            // 
            // lblMinAboveThresholdHistoryBitCnt
            // 
            this.lblMinAboveThresholdHistoryBitCnt.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMinAboveThresholdHistoryBitCnt.Location = new System.Drawing.Point(123, 7);
            this.lblMinAboveThresholdHistoryBitCnt.Name = "lblMinAboveThresholdHistoryBitCnt";
            this.lblMinAboveThresholdHistoryBitCnt.Size = new System.Drawing.Size(109, C_MAX_NUMBER_OF_BUTTONS);
            this.lblMinAboveThresholdHistoryBitCnt.TabIndex = 57;
            this.lblMinAboveThresholdHistoryBitCnt.Text = "Min Above Threshold\r\nHistory Bit Cnt";
            // 
            // lblAboveThresholdHystHistoryLength
            // 
            this.lblAboveThresholdHystHistoryLength.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAboveThresholdHystHistoryLength.Location = new System.Drawing.Point(239, 7);
            this.lblAboveThresholdHystHistoryLength.Name = "lblAboveThresholdHystHistoryLength";
            this.lblAboveThresholdHystHistoryLength.Size = new System.Drawing.Size(100, C_MAX_NUMBER_OF_BUTTONS);
            this.lblAboveThresholdHystHistoryLength.TabIndex = 58;
            this.lblAboveThresholdHystHistoryLength.Text = "Above Threshold \r\nHyst History Length";
            // 
            // cbApplyCorrectionOnlyAboveNoiseThreshold
            // 
            this.cbApplyCorrectionOnlyAboveNoiseThreshold.Checked = true;
            this.cbApplyCorrectionOnlyAboveNoiseThreshold.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbApplyCorrectionOnlyAboveNoiseThreshold.Location = new System.Drawing.Point(127, 72);
            this.cbApplyCorrectionOnlyAboveNoiseThreshold.Name = "cbApplyCorrectionOnlyAboveNoiseThreshold";
            this.cbApplyCorrectionOnlyAboveNoiseThreshold.Size = new System.Drawing.Size(118, 60);
            this.cbApplyCorrectionOnlyAboveNoiseThreshold.TabIndex = 69;
            this.cbApplyCorrectionOnlyAboveNoiseThreshold.Text = "Apply Corr. Only\r\nAbove Noise Threshold";
            this.cbApplyCorrectionOnlyAboveNoiseThreshold.UseVisualStyleBackColor = true;
            // 
            // cbEmptyAllCapSenseBuffersAfterRelease
            // 
            this.cbEmptyAllCapSenseBuffersAfterRelease.Checked = true;
            this.cbEmptyAllCapSenseBuffersAfterRelease.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbEmptyAllCapSenseBuffersAfterRelease.Location = new System.Drawing.Point(14, 71);
            this.cbEmptyAllCapSenseBuffersAfterRelease.Name = "cbEmptyAllCapSenseBuffersAfterRelease";
            this.cbEmptyAllCapSenseBuffersAfterRelease.Size = new System.Drawing.Size(131, 60);
            this.cbEmptyAllCapSenseBuffersAfterRelease.TabIndex = 68;
            this.cbEmptyAllCapSenseBuffersAfterRelease.Text = "Empty Capsense Buffers After Release";
            this.cbEmptyAllCapSenseBuffersAfterRelease.UseVisualStyleBackColor = true;
            // 
            // cbDriveDuringLockSampling
            // 
            this.cbDriveDuringLockSampling.Checked = true;
            this.cbDriveDuringLockSampling.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbDriveDuringLockSampling.Location = new System.Drawing.Point(585, 76);
            this.cbDriveDuringLockSampling.Name = "cbDriveDuringLockSampling";
            this.cbDriveDuringLockSampling.Size = new System.Drawing.Size(118, 60);
            this.cbDriveDuringLockSampling.TabIndex = 73;
            this.cbDriveDuringLockSampling.Text = "Drive During\r\nLock Sampling";
            this.cbDriveDuringLockSampling.UseVisualStyleBackColor = true;
            // 
            // cbDriveBeforeLockSampling
            // 
            this.cbDriveBeforeLockSampling.Location = new System.Drawing.Point(467, 75);
            this.cbDriveBeforeLockSampling.Name = "cbDriveBeforeLockSampling";
            this.cbDriveBeforeLockSampling.Size = new System.Drawing.Size(131, 60);
            this.cbDriveBeforeLockSampling.TabIndex = 72;
            this.cbDriveBeforeLockSampling.Text = "Drive Before\r\nLock Sampling";
            this.cbDriveBeforeLockSampling.UseVisualStyleBackColor = true;
            // 
            // cbApplyCorrectionFactorWhenHeavyNoise
            // 
            this.cbApplyCorrectionFactorWhenHeavyNoise.Checked = true;
            this.cbApplyCorrectionFactorWhenHeavyNoise.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbApplyCorrectionFactorWhenHeavyNoise.Location = new System.Drawing.Point(242, 149);
            this.cbApplyCorrectionFactorWhenHeavyNoise.Name = "cbApplyCorrectionFactorWhenHeavyNoise";
            this.cbApplyCorrectionFactorWhenHeavyNoise.Size = new System.Drawing.Size(141, 60);
            this.cbApplyCorrectionFactorWhenHeavyNoise.TabIndex = 78;
            this.cbApplyCorrectionFactorWhenHeavyNoise.Text = "Apply Correction Fact\r\nWhen Heavy Noise";
            this.cbApplyCorrectionFactorWhenHeavyNoise.UseVisualStyleBackColor = true;
            // 
            // tbGestureArea
            // 
            this.tbGestureArea.BackColor = System.Drawing.Color.AliceBlue;
            this.tbGestureArea.Controls.Add(this.etbGestureAreaRequiredTotalDistance);
            this.tbGestureArea.Controls.Add(this.etbGestureAreaMaxChangeBetweenMeasurements);
            this.tbGestureArea.Controls.Add(this.etbGestureAreaMinimalNumberOfSamples);
            this.tbGestureArea.Controls.Add(this.gbGestureAreaListViewView);
            this.tbGestureArea.Controls.Add(this.etbGestureAreaFinishTimeout10ms);
            this.tbGestureArea.Controls.Add(this.btnGestureAreaModify);
            this.tbGestureArea.Controls.Add(this.lblGestureAreaMaxChangeBetweenMeasurements);
            this.tbGestureArea.Controls.Add(this.lvGestureAreaList);
            this.tbGestureArea.Controls.Add(this.lblGestureAreaRequiredTotalDistance);
            this.tbGestureArea.Controls.Add(this.btnGestureAreaClear);
            this.tbGestureArea.Controls.Add(this.lblGestureAreaMinimalNumberOfSamples);
            this.tbGestureArea.Controls.Add(this.elbGestureArea);
            this.tbGestureArea.Controls.Add(this.lblGestureAreaFinishTimeout10ms);
            this.tbGestureArea.Controls.Add(this.btnGestureAreaRemove);
            this.tbGestureArea.Controls.Add(this.etbGestureAreaTopLeftX1);
            this.tbGestureArea.Controls.Add(this.button1);
            this.tbGestureArea.Controls.Add(this.btnGestureAreaNew);
            this.tbGestureArea.Controls.Add(this.btnGestureAreaAdd);
            this.tbGestureArea.Controls.Add(this.etbGestureAreaBottomRightY2);
            this.tbGestureArea.Controls.Add(this.etbGestureAreaBottomRightX2);
            this.tbGestureArea.Controls.Add(this.lblGestureAreaHeight);
            this.tbGestureArea.Controls.Add(this.etbGestureAreaTopLeftY1);
            this.tbGestureArea.Controls.Add(this.lblGestureAreaWidth);
            this.tbGestureArea.Controls.Add(this.lblGestureAreaTopLeftY1);
            this.tbGestureArea.Controls.Add(this.etbGestureAreaHeight);
            this.tbGestureArea.Controls.Add(this.lblGestureAreaTopLeftX1);
            this.tbGestureArea.Controls.Add(this.etbGestureAreaWidth);
            this.tbGestureArea.Controls.Add(this.lblGestureAreaBottomRightX2);
            this.tbGestureArea.Controls.Add(this.label10);
            this.tbGestureArea.Controls.Add(this.lblGestureAreaBottomRightY2);
            this.tbGestureArea.Controls.Add(this.label11);
            this.tbGestureArea.Controls.Add(this.label5);
            this.tbGestureArea.Controls.Add(this.label6);
            this.tbGestureArea.Controls.Add(this.label7);
            this.tbGestureArea.Controls.Add(this.lblGestureArea);
            this.tbGestureArea.Location = new System.Drawing.Point(4, 25);
            this.tbGestureArea.Name = "tbGestureArea";
            this.tbGestureArea.Padding = new System.Windows.Forms.Padding(3);
            this.tbGestureArea.Size = new System.Drawing.Size(1012, 233);
            this.tbGestureArea.TabIndex = 1;
            this.tbGestureArea.Text = "GestureArea";
            // 
            // etbGestureAreaRequiredTotalDistance
            // 
            this.etbGestureAreaRequiredTotalDistance._AllowNegative = true;
            this.etbGestureAreaRequiredTotalDistance._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbGestureAreaRequiredTotalDistance._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbGestureAreaRequiredTotalDistance._BackColorNoError = System.Drawing.Color.White;
            this.etbGestureAreaRequiredTotalDistance._BinaryDigits = -1;
            this.etbGestureAreaRequiredTotalDistance._BinarySpaceCharDividerPosition = 8;
            this.etbGestureAreaRequiredTotalDistance._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbGestureAreaRequiredTotalDistance._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbGestureAreaRequiredTotalDistance._MaxValue = 255D;
            this.etbGestureAreaRequiredTotalDistance._MinValue = 0D;
            this.etbGestureAreaRequiredTotalDistance._NumericPrecision = 0;
            this.etbGestureAreaRequiredTotalDistance._RoundValue = 0;
            this.etbGestureAreaRequiredTotalDistance._TimeSpanWrongKeyError = 250;
            this.etbGestureAreaRequiredTotalDistance._UseNumberFormatGroupSeparator = true;
            this.etbGestureAreaRequiredTotalDistance.BackColor = System.Drawing.Color.White;
            this.etbGestureAreaRequiredTotalDistance.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbGestureAreaRequiredTotalDistance.Location = new System.Drawing.Point(216, 132);
            this.etbGestureAreaRequiredTotalDistance.Name = "etbGestureAreaRequiredTotalDistance";
            this.etbGestureAreaRequiredTotalDistance.ShowLeadingZeroesForHex = false;
            this.etbGestureAreaRequiredTotalDistance.Size = new System.Drawing.Size(47, 20);
            this.etbGestureAreaRequiredTotalDistance.TabIndex = 8;
            this.etbGestureAreaRequiredTotalDistance.Text = "0";
            this.etbGestureAreaRequiredTotalDistance.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbGestureAreaMaxChangeBetweenMeasurements
            // 
            this.etbGestureAreaMaxChangeBetweenMeasurements._AllowNegative = true;
            this.etbGestureAreaMaxChangeBetweenMeasurements._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbGestureAreaMaxChangeBetweenMeasurements._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbGestureAreaMaxChangeBetweenMeasurements._BackColorNoError = System.Drawing.Color.White;
            this.etbGestureAreaMaxChangeBetweenMeasurements._BinaryDigits = -1;
            this.etbGestureAreaMaxChangeBetweenMeasurements._BinarySpaceCharDividerPosition = 8;
            this.etbGestureAreaMaxChangeBetweenMeasurements._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbGestureAreaMaxChangeBetweenMeasurements._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbGestureAreaMaxChangeBetweenMeasurements._MaxValue = 255D;
            this.etbGestureAreaMaxChangeBetweenMeasurements._MinValue = 0D;
            this.etbGestureAreaMaxChangeBetweenMeasurements._NumericPrecision = 0;
            this.etbGestureAreaMaxChangeBetweenMeasurements._RoundValue = 0;
            this.etbGestureAreaMaxChangeBetweenMeasurements._TimeSpanWrongKeyError = 250;
            this.etbGestureAreaMaxChangeBetweenMeasurements._UseNumberFormatGroupSeparator = true;
            this.etbGestureAreaMaxChangeBetweenMeasurements.BackColor = System.Drawing.Color.White;
            this.etbGestureAreaMaxChangeBetweenMeasurements.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbGestureAreaMaxChangeBetweenMeasurements.Location = new System.Drawing.Point(216, 160);
            this.etbGestureAreaMaxChangeBetweenMeasurements.Name = "etbGestureAreaMaxChangeBetweenMeasurements";
            this.etbGestureAreaMaxChangeBetweenMeasurements.ShowLeadingZeroesForHex = false;
            this.etbGestureAreaMaxChangeBetweenMeasurements.Size = new System.Drawing.Size(47, 20);
            this.etbGestureAreaMaxChangeBetweenMeasurements.TabIndex = 9;
            this.etbGestureAreaMaxChangeBetweenMeasurements.Text = "0";
            this.etbGestureAreaMaxChangeBetweenMeasurements.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbGestureAreaMinimalNumberOfSamples
            // 
            this.etbGestureAreaMinimalNumberOfSamples._AllowNegative = true;
            this.etbGestureAreaMinimalNumberOfSamples._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbGestureAreaMinimalNumberOfSamples._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbGestureAreaMinimalNumberOfSamples._BackColorNoError = System.Drawing.Color.White;
            this.etbGestureAreaMinimalNumberOfSamples._BinaryDigits = -1;
            this.etbGestureAreaMinimalNumberOfSamples._BinarySpaceCharDividerPosition = 8;
            this.etbGestureAreaMinimalNumberOfSamples._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbGestureAreaMinimalNumberOfSamples._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbGestureAreaMinimalNumberOfSamples._MaxValue = 255D;
            this.etbGestureAreaMinimalNumberOfSamples._MinValue = 0D;
            this.etbGestureAreaMinimalNumberOfSamples._NumericPrecision = 0;
            this.etbGestureAreaMinimalNumberOfSamples._RoundValue = 0;
            this.etbGestureAreaMinimalNumberOfSamples._TimeSpanWrongKeyError = 250;
            this.etbGestureAreaMinimalNumberOfSamples._UseNumberFormatGroupSeparator = true;
            this.etbGestureAreaMinimalNumberOfSamples.BackColor = System.Drawing.Color.White;
            this.etbGestureAreaMinimalNumberOfSamples.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbGestureAreaMinimalNumberOfSamples.Location = new System.Drawing.Point(216, 76);
            this.etbGestureAreaMinimalNumberOfSamples.Name = "etbGestureAreaMinimalNumberOfSamples";
            this.etbGestureAreaMinimalNumberOfSamples.ShowLeadingZeroesForHex = false;
            this.etbGestureAreaMinimalNumberOfSamples.Size = new System.Drawing.Size(47, 20);
            this.etbGestureAreaMinimalNumberOfSamples.TabIndex = 6;
            this.etbGestureAreaMinimalNumberOfSamples.Text = "0";
            this.etbGestureAreaMinimalNumberOfSamples.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // gbGestureAreaListViewView
            // 
            this.gbGestureAreaListViewView.Controls.Add(this.rbGestureAreaList);
            this.gbGestureAreaListViewView.Controls.Add(this.rbGestureAreaGroup);
            this.gbGestureAreaListViewView.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F);
            this.gbGestureAreaListViewView.ForeColor = System.Drawing.Color.RoyalBlue;
            this.gbGestureAreaListViewView.Location = new System.Drawing.Point(548, 4);
            this.gbGestureAreaListViewView.Name = "gbGestureAreaListViewView";
            this.gbGestureAreaListViewView.Size = new System.Drawing.Size(147, 56);
            this.gbGestureAreaListViewView.TabIndex = 58;
            this.gbGestureAreaListViewView.TabStop = false;
            this.gbGestureAreaListViewView.Text = "ListView Style";
            // 
            // rbGestureAreaList
            // 
            this.rbGestureAreaList.AutoSize = true;
            this.rbGestureAreaList.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rbGestureAreaList.Location = new System.Drawing.Point(93, 22);
            this.rbGestureAreaList.Name = "rbGestureAreaList";
            this.rbGestureAreaList.Size = new System.Drawing.Size(48, 19);
            this.rbGestureAreaList.TabIndex = 1;
            this.rbGestureAreaList.TabStop = true;
            this.rbGestureAreaList.Text = "List";
            this.rbGestureAreaList.UseVisualStyleBackColor = true;
            this.rbGestureAreaList.CheckedChanged += new System.EventHandler(this.rbGestureAreaList_CheckedChanged);
            // 
            // rbGestureAreaGroup
            // 
            this.rbGestureAreaGroup.AutoSize = true;
            this.rbGestureAreaGroup.Checked = true;
            this.rbGestureAreaGroup.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rbGestureAreaGroup.Location = new System.Drawing.Point(7, 22);
            this.rbGestureAreaGroup.Name = "rbGestureAreaGroup";
            this.rbGestureAreaGroup.Size = new System.Drawing.Size(64, 19);
            this.rbGestureAreaGroup.TabIndex = 0;
            this.rbGestureAreaGroup.TabStop = true;
            this.rbGestureAreaGroup.Text = "Group";
            this.rbGestureAreaGroup.UseVisualStyleBackColor = true;
            this.rbGestureAreaGroup.CheckedChanged += new System.EventHandler(this.rbGestureAreaGroup_CheckedChanged);
            // 
            // etbGestureAreaFinishTimeout10ms
            // 
            this.etbGestureAreaFinishTimeout10ms._AllowNegative = true;
            this.etbGestureAreaFinishTimeout10ms._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbGestureAreaFinishTimeout10ms._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbGestureAreaFinishTimeout10ms._BackColorNoError = System.Drawing.Color.White;
            this.etbGestureAreaFinishTimeout10ms._BinaryDigits = -1;
            this.etbGestureAreaFinishTimeout10ms._BinarySpaceCharDividerPosition = 8;
            this.etbGestureAreaFinishTimeout10ms._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbGestureAreaFinishTimeout10ms._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbGestureAreaFinishTimeout10ms._MaxValue = 255D;
            this.etbGestureAreaFinishTimeout10ms._MinValue = 0D;
            this.etbGestureAreaFinishTimeout10ms._NumericPrecision = 0;
            this.etbGestureAreaFinishTimeout10ms._RoundValue = 0;
            this.etbGestureAreaFinishTimeout10ms._TimeSpanWrongKeyError = 250;
            this.etbGestureAreaFinishTimeout10ms._UseNumberFormatGroupSeparator = true;
            this.etbGestureAreaFinishTimeout10ms.BackColor = System.Drawing.Color.White;
            this.etbGestureAreaFinishTimeout10ms.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbGestureAreaFinishTimeout10ms.Location = new System.Drawing.Point(216, 104);
            this.etbGestureAreaFinishTimeout10ms.Name = "etbGestureAreaFinishTimeout10ms";
            this.etbGestureAreaFinishTimeout10ms.ShowLeadingZeroesForHex = false;
            this.etbGestureAreaFinishTimeout10ms.Size = new System.Drawing.Size(47, 20);
            this.etbGestureAreaFinishTimeout10ms.TabIndex = 7;
            this.etbGestureAreaFinishTimeout10ms.Text = "0";
            this.etbGestureAreaFinishTimeout10ms.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // btnGestureAreaModify
            // 
            this.btnGestureAreaModify.BackColor = System.Drawing.SystemColors.Control;
            this.btnGestureAreaModify.Enabled = false;
            this.btnGestureAreaModify.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnGestureAreaModify.Image = global::GarroVik.HSTouchTool.Properties.Resources.breakpoint_into;
            this.btnGestureAreaModify.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnGestureAreaModify.Location = new System.Drawing.Point(393, 122);
            this.btnGestureAreaModify.Name = "btnGestureAreaModify";
            this.btnGestureAreaModify.Size = new System.Drawing.Size(150, 52);
            this.btnGestureAreaModify.TabIndex = 55;
            this.btnGestureAreaModify.Text = "Modify    ";
            this.btnGestureAreaModify.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnGestureAreaModify.UseVisualStyleBackColor = false;
            this.btnGestureAreaModify.Click += new System.EventHandler(this.btnGestureAreaModify_Click);
            // 
            // lblGestureAreaMaxChangeBetweenMeasurements
            // 
            this.lblGestureAreaMaxChangeBetweenMeasurements.BackColor = System.Drawing.SystemColors.Control;
            this.lblGestureAreaMaxChangeBetweenMeasurements.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblGestureAreaMaxChangeBetweenMeasurements.Location = new System.Drawing.Point(123, 158);
            this.lblGestureAreaMaxChangeBetweenMeasurements.Name = "lblGestureAreaMaxChangeBetweenMeasurements";
            this.lblGestureAreaMaxChangeBetweenMeasurements.Size = new System.Drawing.Size(94, 27);
            this.lblGestureAreaMaxChangeBetweenMeasurements.TabIndex = 79;
            this.lblGestureAreaMaxChangeBetweenMeasurements.Text = "Max Measurement Change";
            // 
            // lvGestureAreaList
            // 
            this.lvGestureAreaList.Activation = System.Windows.Forms.ItemActivation.OneClick;
            this.lvGestureAreaList.HideSelection = false;
            this.lvGestureAreaList.Location = new System.Drawing.Point(699, 34);
            this.lvGestureAreaList.MultiSelect = false;
            this.lvGestureAreaList.Name = "lvGestureAreaList";
            this.lvGestureAreaList.Size = new System.Drawing.Size(310, 194);
            this.lvGestureAreaList.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lvGestureAreaList.TabIndex = 41;
            this.lvGestureAreaList.UseCompatibleStateImageBehavior = false;
            this.lvGestureAreaList.ItemActivate += new System.EventHandler(this.lvGestureAreaList_ItemActivate);
            this.lvGestureAreaList.SelectedIndexChanged += new System.EventHandler(this.lvGestureAreaList_SelectedIndexChanged);
            // 
            // lblGestureAreaRequiredTotalDistance
            // 
            this.lblGestureAreaRequiredTotalDistance.BackColor = System.Drawing.SystemColors.Control;
            this.lblGestureAreaRequiredTotalDistance.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblGestureAreaRequiredTotalDistance.Location = new System.Drawing.Point(123, 126);
            this.lblGestureAreaRequiredTotalDistance.Name = "lblGestureAreaRequiredTotalDistance";
            this.lblGestureAreaRequiredTotalDistance.Size = new System.Drawing.Size(94, 28);
            this.lblGestureAreaRequiredTotalDistance.TabIndex = 77;
            this.lblGestureAreaRequiredTotalDistance.Text = "Finish Timeout [10ms]";
            // 
            // btnGestureAreaClear
            // 
            this.btnGestureAreaClear.BackColor = System.Drawing.SystemColors.Control;
            this.btnGestureAreaClear.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnGestureAreaClear.Image = global::GarroVik.HSTouchTool.Properties.Resources.breakpoints_delete;
            this.btnGestureAreaClear.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnGestureAreaClear.Location = new System.Drawing.Point(547, 121);
            this.btnGestureAreaClear.Name = "btnGestureAreaClear";
            this.btnGestureAreaClear.Size = new System.Drawing.Size(150, 52);
            this.btnGestureAreaClear.TabIndex = 57;
            this.btnGestureAreaClear.Text = "    Clear";
            this.btnGestureAreaClear.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnGestureAreaClear.UseVisualStyleBackColor = false;
            this.btnGestureAreaClear.Click += new System.EventHandler(this.btnGestureAreaClear_Click);
            // 
            // lblGestureAreaMinimalNumberOfSamples
            // 
            this.lblGestureAreaMinimalNumberOfSamples.AutoSize = true;
            this.lblGestureAreaMinimalNumberOfSamples.BackColor = System.Drawing.SystemColors.Control;
            this.lblGestureAreaMinimalNumberOfSamples.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblGestureAreaMinimalNumberOfSamples.Location = new System.Drawing.Point(123, 79);
            this.lblGestureAreaMinimalNumberOfSamples.Name = "lblGestureAreaMinimalNumberOfSamples";
            this.lblGestureAreaMinimalNumberOfSamples.Size = new System.Drawing.Size(67, 13);
            this.lblGestureAreaMinimalNumberOfSamples.TabIndex = 73;
            this.lblGestureAreaMinimalNumberOfSamples.Text = "Min Samples";
            // 
            // elbGestureArea
            // 
            this.elbGestureArea._GradientMode = GarroVik.UserControls.EnhancedLabel.GradientModeEnum.Vertical;
            this.elbGestureArea.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.elbGestureArea.Location = new System.Drawing.Point(698, 6);
            this.elbGestureArea.Name = "elbGestureArea";
            this.elbGestureArea.Size = new System.Drawing.Size(310, 24);
            this.elbGestureArea.TabIndex = 42;
            this.elbGestureArea.Text = "Gesture Area List";
            this.elbGestureArea.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblGestureAreaFinishTimeout10ms
            // 
            this.lblGestureAreaFinishTimeout10ms.AutoSize = true;
            this.lblGestureAreaFinishTimeout10ms.BackColor = System.Drawing.SystemColors.Control;
            this.lblGestureAreaFinishTimeout10ms.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblGestureAreaFinishTimeout10ms.Location = new System.Drawing.Point(123, 106);
            this.lblGestureAreaFinishTimeout10ms.Name = "lblGestureAreaFinishTimeout10ms";
            this.lblGestureAreaFinishTimeout10ms.Size = new System.Drawing.Size(81, 13);
            this.lblGestureAreaFinishTimeout10ms.TabIndex = 75;
            this.lblGestureAreaFinishTimeout10ms.Text = "Req. Total Dist.";
            // 
            // btnGestureAreaRemove
            // 
            this.btnGestureAreaRemove.BackColor = System.Drawing.SystemColors.Control;
            this.btnGestureAreaRemove.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnGestureAreaRemove.Image = global::GarroVik.HSTouchTool.Properties.Resources.breakpoint_delete;
            this.btnGestureAreaRemove.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnGestureAreaRemove.Location = new System.Drawing.Point(546, 64);
            this.btnGestureAreaRemove.Name = "btnGestureAreaRemove";
            this.btnGestureAreaRemove.Size = new System.Drawing.Size(150, 52);
            this.btnGestureAreaRemove.TabIndex = 56;
            this.btnGestureAreaRemove.Text = "    Delete";
            this.btnGestureAreaRemove.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnGestureAreaRemove.UseVisualStyleBackColor = false;
            this.btnGestureAreaRemove.Click += new System.EventHandler(this.btnGestureAreaRemove_Click);
            // 
            // etbGestureAreaTopLeftX1
            // 
            this.etbGestureAreaTopLeftX1._AllowNegative = false;
            this.etbGestureAreaTopLeftX1._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbGestureAreaTopLeftX1._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbGestureAreaTopLeftX1._BackColorNoError = System.Drawing.Color.White;
            this.etbGestureAreaTopLeftX1._BinaryDigits = -1;
            this.etbGestureAreaTopLeftX1._BinarySpaceCharDividerPosition = 8;
            this.etbGestureAreaTopLeftX1._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbGestureAreaTopLeftX1._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbGestureAreaTopLeftX1._MaxValue = 255D;
            this.etbGestureAreaTopLeftX1._MinValue = 0D;
            this.etbGestureAreaTopLeftX1._NumericPrecision = 0;
            this.etbGestureAreaTopLeftX1._RoundValue = 0;
            this.etbGestureAreaTopLeftX1._TimeSpanWrongKeyError = 250;
            this.etbGestureAreaTopLeftX1._UseNumberFormatGroupSeparator = true;
            this.etbGestureAreaTopLeftX1.BackColor = System.Drawing.Color.White;
            this.etbGestureAreaTopLeftX1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbGestureAreaTopLeftX1.Location = new System.Drawing.Point(41, 55);
            this.etbGestureAreaTopLeftX1.Name = "etbGestureAreaTopLeftX1";
            this.etbGestureAreaTopLeftX1.ShowLeadingZeroesForHex = false;
            this.etbGestureAreaTopLeftX1.Size = new System.Drawing.Size(64, 20);
            this.etbGestureAreaTopLeftX1.TabIndex = 0;
            this.etbGestureAreaTopLeftX1.Text = "0";
            this.etbGestureAreaTopLeftX1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // button1
            // 
            this.button1.BackColor = System.Drawing.SystemColors.Control;
            this.button1.Enabled = false;
            this.button1.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.button1.Location = new System.Drawing.Point(119, 69);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(150, 121);
            this.button1.TabIndex = 31;
            this.button1.UseVisualStyleBackColor = false;
            // 
            // btnGestureAreaNew
            // 
            this.btnGestureAreaNew.BackColor = System.Drawing.SystemColors.Control;
            this.btnGestureAreaNew.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnGestureAreaNew.Image = global::GarroVik.HSTouchTool.Properties.Resources.breakpoint_new;
            this.btnGestureAreaNew.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnGestureAreaNew.Location = new System.Drawing.Point(393, 8);
            this.btnGestureAreaNew.Name = "btnGestureAreaNew";
            this.btnGestureAreaNew.Size = new System.Drawing.Size(150, 52);
            this.btnGestureAreaNew.TabIndex = 53;
            this.btnGestureAreaNew.Text = "New    ";
            this.btnGestureAreaNew.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnGestureAreaNew.UseVisualStyleBackColor = false;
            this.btnGestureAreaNew.Click += new System.EventHandler(this.btnGestureAreaNew_Click);
            // 
            // btnGestureAreaAdd
            // 
            this.btnGestureAreaAdd.BackColor = System.Drawing.SystemColors.Control;
            this.btnGestureAreaAdd.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnGestureAreaAdd.Image = global::GarroVik.HSTouchTool.Properties.Resources.breakpoint_add;
            this.btnGestureAreaAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnGestureAreaAdd.Location = new System.Drawing.Point(393, 65);
            this.btnGestureAreaAdd.Name = "btnGestureAreaAdd";
            this.btnGestureAreaAdd.Size = new System.Drawing.Size(150, 52);
            this.btnGestureAreaAdd.TabIndex = 54;
            this.btnGestureAreaAdd.Text = "Add    ";
            this.btnGestureAreaAdd.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnGestureAreaAdd.UseVisualStyleBackColor = false;
            this.btnGestureAreaAdd.Click += new System.EventHandler(this.btnGestureAreaAdd_Click);
            // 
            // etbGestureAreaBottomRightY2
            // 
            this.etbGestureAreaBottomRightY2._AllowNegative = false;
            this.etbGestureAreaBottomRightY2._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbGestureAreaBottomRightY2._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbGestureAreaBottomRightY2._BackColorNoError = System.Drawing.Color.White;
            this.etbGestureAreaBottomRightY2._BinaryDigits = -1;
            this.etbGestureAreaBottomRightY2._BinarySpaceCharDividerPosition = 8;
            this.etbGestureAreaBottomRightY2._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbGestureAreaBottomRightY2._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbGestureAreaBottomRightY2._MaxValue = 255D;
            this.etbGestureAreaBottomRightY2._MinValue = 0D;
            this.etbGestureAreaBottomRightY2._NumericPrecision = 0;
            this.etbGestureAreaBottomRightY2._RoundValue = 0;
            this.etbGestureAreaBottomRightY2._TimeSpanWrongKeyError = 250;
            this.etbGestureAreaBottomRightY2._UseNumberFormatGroupSeparator = true;
            this.etbGestureAreaBottomRightY2.BackColor = System.Drawing.Color.White;
            this.etbGestureAreaBottomRightY2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbGestureAreaBottomRightY2.Location = new System.Drawing.Point(218, 205);
            this.etbGestureAreaBottomRightY2.Name = "etbGestureAreaBottomRightY2";
            this.etbGestureAreaBottomRightY2.ShowLeadingZeroesForHex = false;
            this.etbGestureAreaBottomRightY2.Size = new System.Drawing.Size(64, 20);
            this.etbGestureAreaBottomRightY2.TabIndex = 2;
            this.etbGestureAreaBottomRightY2.Text = "0";
            this.etbGestureAreaBottomRightY2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbGestureAreaBottomRightX2
            // 
            this.etbGestureAreaBottomRightX2._AllowNegative = false;
            this.etbGestureAreaBottomRightX2._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbGestureAreaBottomRightX2._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbGestureAreaBottomRightX2._BackColorNoError = System.Drawing.Color.White;
            this.etbGestureAreaBottomRightX2._BinaryDigits = -1;
            this.etbGestureAreaBottomRightX2._BinarySpaceCharDividerPosition = 8;
            this.etbGestureAreaBottomRightX2._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbGestureAreaBottomRightX2._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbGestureAreaBottomRightX2._MaxValue = 255D;
            this.etbGestureAreaBottomRightX2._MinValue = 0D;
            this.etbGestureAreaBottomRightX2._NumericPrecision = 0;
            this.etbGestureAreaBottomRightX2._RoundValue = 0;
            this.etbGestureAreaBottomRightX2._TimeSpanWrongKeyError = 250;
            this.etbGestureAreaBottomRightX2._UseNumberFormatGroupSeparator = true;
            this.etbGestureAreaBottomRightX2.BackColor = System.Drawing.Color.White;
            this.etbGestureAreaBottomRightX2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbGestureAreaBottomRightX2.Location = new System.Drawing.Point(285, 180);
            this.etbGestureAreaBottomRightX2.Name = "etbGestureAreaBottomRightX2";
            this.etbGestureAreaBottomRightX2.ShowLeadingZeroesForHex = false;
            this.etbGestureAreaBottomRightX2.Size = new System.Drawing.Size(64, 20);
            this.etbGestureAreaBottomRightX2.TabIndex = 3;
            this.etbGestureAreaBottomRightX2.Text = "0";
            this.etbGestureAreaBottomRightX2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblGestureAreaHeight
            // 
            this.lblGestureAreaHeight.AutoSize = true;
            this.lblGestureAreaHeight.BackColor = System.Drawing.Color.LightYellow;
            this.lblGestureAreaHeight.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblGestureAreaHeight.ForeColor = System.Drawing.Color.Turquoise;
            this.lblGestureAreaHeight.Location = new System.Drawing.Point(37, 202);
            this.lblGestureAreaHeight.Name = "lblGestureAreaHeight";
            this.lblGestureAreaHeight.Size = new System.Drawing.Size(71, 24);
            this.lblGestureAreaHeight.TabIndex = 41;
            this.lblGestureAreaHeight.Text = "Height";
            // 
            // etbGestureAreaTopLeftY1
            // 
            this.etbGestureAreaTopLeftY1._AllowNegative = false;
            this.etbGestureAreaTopLeftY1._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbGestureAreaTopLeftY1._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbGestureAreaTopLeftY1._BackColorNoError = System.Drawing.Color.White;
            this.etbGestureAreaTopLeftY1._BinaryDigits = -1;
            this.etbGestureAreaTopLeftY1._BinarySpaceCharDividerPosition = 8;
            this.etbGestureAreaTopLeftY1._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbGestureAreaTopLeftY1._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbGestureAreaTopLeftY1._MaxValue = 255D;
            this.etbGestureAreaTopLeftY1._MinValue = 0D;
            this.etbGestureAreaTopLeftY1._NumericPrecision = 0;
            this.etbGestureAreaTopLeftY1._RoundValue = 0;
            this.etbGestureAreaTopLeftY1._TimeSpanWrongKeyError = 250;
            this.etbGestureAreaTopLeftY1._UseNumberFormatGroupSeparator = true;
            this.etbGestureAreaTopLeftY1.BackColor = System.Drawing.Color.White;
            this.etbGestureAreaTopLeftY1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbGestureAreaTopLeftY1.Location = new System.Drawing.Point(108, 32);
            this.etbGestureAreaTopLeftY1.Name = "etbGestureAreaTopLeftY1";
            this.etbGestureAreaTopLeftY1.ShowLeadingZeroesForHex = false;
            this.etbGestureAreaTopLeftY1.Size = new System.Drawing.Size(64, 20);
            this.etbGestureAreaTopLeftY1.TabIndex = 1;
            this.etbGestureAreaTopLeftY1.Text = "0";
            this.etbGestureAreaTopLeftY1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblGestureAreaWidth
            // 
            this.lblGestureAreaWidth.AutoSize = true;
            this.lblGestureAreaWidth.BackColor = System.Drawing.Color.LightYellow;
            this.lblGestureAreaWidth.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblGestureAreaWidth.ForeColor = System.Drawing.Color.Turquoise;
            this.lblGestureAreaWidth.Location = new System.Drawing.Point(207, 3);
            this.lblGestureAreaWidth.Name = "lblGestureAreaWidth";
            this.lblGestureAreaWidth.Size = new System.Drawing.Size(63, 24);
            this.lblGestureAreaWidth.TabIndex = 40;
            this.lblGestureAreaWidth.Text = "Width";
            // 
            // lblGestureAreaTopLeftY1
            // 
            this.lblGestureAreaTopLeftY1.AutoSize = true;
            this.lblGestureAreaTopLeftY1.BackColor = System.Drawing.Color.LightYellow;
            this.lblGestureAreaTopLeftY1.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblGestureAreaTopLeftY1.ForeColor = System.Drawing.Color.Blue;
            this.lblGestureAreaTopLeftY1.Location = new System.Drawing.Point(67, 27);
            this.lblGestureAreaTopLeftY1.Name = "lblGestureAreaTopLeftY1";
            this.lblGestureAreaTopLeftY1.Size = new System.Drawing.Size(34, 24);
            this.lblGestureAreaTopLeftY1.TabIndex = 0;
            this.lblGestureAreaTopLeftY1.Text = "Y1";
            // 
            // etbGestureAreaHeight
            // 
            this.etbGestureAreaHeight._AllowNegative = false;
            this.etbGestureAreaHeight._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbGestureAreaHeight._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbGestureAreaHeight._BackColorNoError = System.Drawing.Color.WhiteSmoke;
            this.etbGestureAreaHeight._BinaryDigits = -1;
            this.etbGestureAreaHeight._BinarySpaceCharDividerPosition = 8;
            this.etbGestureAreaHeight._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbGestureAreaHeight._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbGestureAreaHeight._MaxValue = 255D;
            this.etbGestureAreaHeight._MinValue = 0D;
            this.etbGestureAreaHeight._NumericPrecision = 0;
            this.etbGestureAreaHeight._RoundValue = 0;
            this.etbGestureAreaHeight._TimeSpanWrongKeyError = 250;
            this.etbGestureAreaHeight._UseNumberFormatGroupSeparator = true;
            this.etbGestureAreaHeight.BackColor = System.Drawing.Color.WhiteSmoke;
            this.etbGestureAreaHeight.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbGestureAreaHeight.Location = new System.Drawing.Point(41, 176);
            this.etbGestureAreaHeight.Name = "etbGestureAreaHeight";
            this.etbGestureAreaHeight.ShowLeadingZeroesForHex = false;
            this.etbGestureAreaHeight.Size = new System.Drawing.Size(64, 20);
            this.etbGestureAreaHeight.TabIndex = 4;
            this.etbGestureAreaHeight.Text = "0";
            this.etbGestureAreaHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblGestureAreaTopLeftX1
            // 
            this.lblGestureAreaTopLeftX1.AutoSize = true;
            this.lblGestureAreaTopLeftX1.BackColor = System.Drawing.Color.LightYellow;
            this.lblGestureAreaTopLeftX1.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblGestureAreaTopLeftX1.ForeColor = System.Drawing.Color.Blue;
            this.lblGestureAreaTopLeftX1.Location = new System.Drawing.Point(4, 53);
            this.lblGestureAreaTopLeftX1.Name = "lblGestureAreaTopLeftX1";
            this.lblGestureAreaTopLeftX1.Size = new System.Drawing.Size(36, 24);
            this.lblGestureAreaTopLeftX1.TabIndex = 33;
            this.lblGestureAreaTopLeftX1.Text = "X1";
            // 
            // etbGestureAreaWidth
            // 
            this.etbGestureAreaWidth._AllowNegative = false;
            this.etbGestureAreaWidth._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbGestureAreaWidth._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbGestureAreaWidth._BackColorNoError = System.Drawing.Color.WhiteSmoke;
            this.etbGestureAreaWidth._BinaryDigits = -1;
            this.etbGestureAreaWidth._BinarySpaceCharDividerPosition = 8;
            this.etbGestureAreaWidth._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbGestureAreaWidth._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbGestureAreaWidth._MaxValue = 255D;
            this.etbGestureAreaWidth._MinValue = 0D;
            this.etbGestureAreaWidth._NumericPrecision = 0;
            this.etbGestureAreaWidth._RoundValue = 0;
            this.etbGestureAreaWidth._TimeSpanWrongKeyError = 250;
            this.etbGestureAreaWidth._UseNumberFormatGroupSeparator = true;
            this.etbGestureAreaWidth.BackColor = System.Drawing.Color.WhiteSmoke;
            this.etbGestureAreaWidth.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbGestureAreaWidth.Location = new System.Drawing.Point(210, 33);
            this.etbGestureAreaWidth.Name = "etbGestureAreaWidth";
            this.etbGestureAreaWidth.ShowLeadingZeroesForHex = false;
            this.etbGestureAreaWidth.Size = new System.Drawing.Size(64, 20);
            this.etbGestureAreaWidth.TabIndex = 5;
            this.etbGestureAreaWidth.Text = "0";
            this.etbGestureAreaWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblGestureAreaBottomRightX2
            // 
            this.lblGestureAreaBottomRightX2.AutoSize = true;
            this.lblGestureAreaBottomRightX2.BackColor = System.Drawing.Color.LightYellow;
            this.lblGestureAreaBottomRightX2.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblGestureAreaBottomRightX2.ForeColor = System.Drawing.Color.Red;
            this.lblGestureAreaBottomRightX2.Location = new System.Drawing.Point(351, 177);
            this.lblGestureAreaBottomRightX2.Name = "lblGestureAreaBottomRightX2";
            this.lblGestureAreaBottomRightX2.Size = new System.Drawing.Size(36, 24);
            this.lblGestureAreaBottomRightX2.TabIndex = 34;
            this.lblGestureAreaBottomRightX2.Text = "X2";
            // 
            // label10
            // 
            this.label10.BackColor = System.Drawing.Color.Blue;
            this.label10.Location = new System.Drawing.Point(114, 64);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(10, 10);
            this.label10.TabIndex = 36;
            // 
            // lblGestureAreaBottomRightY2
            // 
            this.lblGestureAreaBottomRightY2.AutoSize = true;
            this.lblGestureAreaBottomRightY2.BackColor = System.Drawing.Color.LightYellow;
            this.lblGestureAreaBottomRightY2.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblGestureAreaBottomRightY2.ForeColor = System.Drawing.Color.Red;
            this.lblGestureAreaBottomRightY2.Location = new System.Drawing.Point(287, 203);
            this.lblGestureAreaBottomRightY2.Name = "lblGestureAreaBottomRightY2";
            this.lblGestureAreaBottomRightY2.Size = new System.Drawing.Size(34, 24);
            this.lblGestureAreaBottomRightY2.TabIndex = 3;
            this.lblGestureAreaBottomRightY2.Text = "Y2";
            // 
            // label11
            // 
            this.label11.BackColor = System.Drawing.Color.Red;
            this.label11.Location = new System.Drawing.Point(264, 185);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(10, 10);
            this.label11.TabIndex = 37;
            // 
            // label5
            // 
            this.label5.BackColor = System.Drawing.Color.DarkGray;
            this.label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.label5.Location = new System.Drawing.Point(117, 67);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(154, 125);
            this.label5.TabIndex = 3;
            // 
            // label6
            // 
            this.label6.BackColor = System.Drawing.Color.Turquoise;
            this.label6.Location = new System.Drawing.Point(117, 186);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(10, 10);
            this.label6.TabIndex = 43;
            // 
            // label7
            // 
            this.label7.BackColor = System.Drawing.Color.Turquoise;
        }

#endregion Methods(p)
    }
}
