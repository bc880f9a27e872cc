using System.Windows.Forms;
using GarroVik.UserControls;
using GarroVik.UserControls.EnhancedDrawingArea;

namespace GarroVik.HSTouchTool
{
    public partial class FrmMain : clsDPIAwarenessForm, EnhancedDrawingArea.IForm
    {

        /* Function *******************************************************
        * Procedure: InitializeComponentPart6
        * Description: Procedure to initialize the form
        * Parameters: 
        * Returns: 
        *******************************************************************/
        private void InitializeComponentPart6()
        {
            this.label7.Location = new System.Drawing.Point(265, 67);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(10, 10);
            this.label7.TabIndex = 42;
            this.lblGestureArea.BackColor = System.Drawing.Color.LightYellow;
            this.lblGestureArea.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblGestureArea.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblGestureArea.Location = new System.Drawing.Point(0, -2);
            this.lblGestureArea.Name = "lblGestureArea";
            this.lblGestureArea.Size = new System.Drawing.Size(390, 233);
            this.lblGestureArea.TabIndex = 46;
            this.lblGestureArea.Text = "Gesture Area Designer";
            this.tbCorrectionFactWidget0.BackColor = System.Drawing.Color.AliceBlue;
            this.tbCorrectionFactWidget0.Controls.Add(this.label14);
            this.tbCorrectionFactWidget0.Controls.Add(this.gbCorrectionFactorWidget0);
            this.tbCorrectionFactWidget0.Controls.Add(this.enhancedDrawingArea1);
            this.tbCorrectionFactWidget0.Controls.Add(this.pictureBox1);
            this.tbCorrectionFactWidget0.Location = new System.Drawing.Point(4, 25);
            this.tbCorrectionFactWidget0.Name = "tbCorrectionFactWidget0";
            this.tbCorrectionFactWidget0.Size = new System.Drawing.Size(1012, 233);
            this.tbCorrectionFactWidget0.TabIndex = 2;
            this.tbCorrectionFactWidget0.Text = "Correction Factor Widget 0";
            this.label14.AutoEllipsis = true;
            this.label14.AutoSize = true;
            this.label14.BackColor = System.Drawing.Color.WhiteSmoke;
            this.label14.Font = new System.Drawing.Font("Arial", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label14.Location = new System.Drawing.Point(730, 20);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(56, C_CRITICAL_NUMBER_OF_BUTTONS);
            this.label14.TabIndex = 53;
            this.label14.Text = "GARROVIK";
            // 
            // gbCorrectionFactorWidget0
            // 
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_11);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_12);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_12);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_11);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_12);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_11);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_6);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_8);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_7);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_6);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_8);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_7);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_6);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_8);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_7);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_3);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_5);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_4);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_3);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_5);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_4);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_3);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_5);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_4);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_9);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_10);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_10);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_9);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_10);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_9);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_0);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_2);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_2_1);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_0);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_2);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_1_1);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_0);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_2);
            this.gbCorrectionFactorWidget0.Controls.Add(this.etbCorr0_0_1);
            this.gbCorrectionFactorWidget0.Location = new System.Drawing.Point(33, 27);
            this.gbCorrectionFactorWidget0.Name = "gbCorrectionFactorWidget0";
            this.gbCorrectionFactorWidget0.Size = new System.Drawing.Size(740, 170);
            this.gbCorrectionFactorWidget0.TabIndex = 80;
            this.gbCorrectionFactorWidget0.TabStop = false;
            this.gbCorrectionFactorWidget0.Text = "Correction Factors";
            // 
            // etbCorr0_1_11
            // 
            this.etbCorr0_1_11._AllowNegative = false;
            this.etbCorr0_1_11._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_11._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_11._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_11._BinaryDigits = -1;
            this.etbCorr0_1_11._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_11._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_11._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_11._MaxValue = 65535D;
            this.etbCorr0_1_11._MinValue = 0D;
            this.etbCorr0_1_11._NumericPrecision = 0;
            this.etbCorr0_1_11._RoundValue = 0;
            this.etbCorr0_1_11._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_11._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_11.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_11.Location = new System.Drawing.Point(625, 77);
            this.etbCorr0_1_11.Name = "etbCorr0_1_11";
            this.etbCorr0_1_11.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_11.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_11.TabIndex = 125;
            this.etbCorr0_1_11.Text = "0";
            this.etbCorr0_1_11.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_1_12
            // 
            this.etbCorr0_1_12._AllowNegative = false;
            this.etbCorr0_1_12._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_12._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_12._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_12._BinaryDigits = -1;
            this.etbCorr0_1_12._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_12._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_12._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_12._MaxValue = 65535D;
            this.etbCorr0_1_12._MinValue = 0D;
            this.etbCorr0_1_12._NumericPrecision = 0;
            this.etbCorr0_1_12._RoundValue = 0;
            this.etbCorr0_1_12._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_12._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_12.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_12.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_12.Location = new System.Drawing.Point(681, 77);
            this.etbCorr0_1_12.Name = "etbCorr0_1_12";
            this.etbCorr0_1_12.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_12.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_12.TabIndex = 126;
            this.etbCorr0_1_12.Text = "0";
            this.etbCorr0_1_12.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_12
            // 
            this.etbCorr0_2_12._AllowNegative = false;
            this.etbCorr0_2_12._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_12._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_12._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_12._BinaryDigits = -1;
            this.etbCorr0_2_12._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_12._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_12._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_12._MaxValue = 65535D;
            this.etbCorr0_2_12._MinValue = 0D;
            this.etbCorr0_2_12._NumericPrecision = 0;
            this.etbCorr0_2_12._RoundValue = 0;
            this.etbCorr0_2_12._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_12._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_12.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_12.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_12.Location = new System.Drawing.Point(681, 127);
            this.etbCorr0_2_12.Name = "etbCorr0_2_12";
            this.etbCorr0_2_12.ShowLeadingZeroesForHex = false;
            this.etbCorr0_2_12.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_12.TabIndex = 139;
            this.etbCorr0_2_12.Text = "0";
            this.etbCorr0_2_12.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_11
            // 
            this.etbCorr0_0_11._AllowNegative = false;
            this.etbCorr0_0_11._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_11._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_11._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_11._BinaryDigits = -1;
            this.etbCorr0_0_11._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_11._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_11._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_11._MaxValue = 65535D;
            this.etbCorr0_0_11._MinValue = 0D;
            this.etbCorr0_0_11._NumericPrecision = 0;
            this.etbCorr0_0_11._RoundValue = 0;
            this.etbCorr0_0_11._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_11._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_11.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_11.Location = new System.Drawing.Point(625, 27);
            this.etbCorr0_0_11.Name = "etbCorr0_0_11";
            this.etbCorr0_0_11.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_11.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_11.TabIndex = 111;
            this.etbCorr0_0_11.Text = "0";
            this.etbCorr0_0_11.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_12
            // 
            this.etbCorr0_0_12._AllowNegative = false;
            this.etbCorr0_0_12._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_12._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_12._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_12._BinaryDigits = -1;
            this.etbCorr0_0_12._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_12._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_12._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_12._MaxValue = 65535D;
            this.etbCorr0_0_12._MinValue = 0D;
            this.etbCorr0_0_12._NumericPrecision = 0;
            this.etbCorr0_0_12._RoundValue = 0;
            this.etbCorr0_0_12._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_12._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_12.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_12.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_12.Location = new System.Drawing.Point(681, 27);
            this.etbCorr0_0_12.Name = "etbCorr0_0_12";
            this.etbCorr0_0_12.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_12.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_12.TabIndex = 112;
            this.etbCorr0_0_12.Text = "0";
            this.etbCorr0_0_12.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_11
            // 
            this.etbCorr0_2_11._AllowNegative = false;
            this.etbCorr0_2_11._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_11._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_11._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_11._BinaryDigits = -1;
            this.etbCorr0_2_11._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_11._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_11._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_11._MaxValue = 65535D;
            this.etbCorr0_2_11._MinValue = 0D;
            this.etbCorr0_2_11._NumericPrecision = 0;
            this.etbCorr0_2_11._RoundValue = 0;
            this.etbCorr0_2_11._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_11._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_11.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_11.Location = new System.Drawing.Point(625, 127);
            this.etbCorr0_2_11.Name = "etbCorr0_2_11";
            this.etbCorr0_2_11.ShowLeadingZeroesForHex = false;
            this.etbCorr0_2_11.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_11.TabIndex = 138;
            this.etbCorr0_2_11.Text = "0";
            this.etbCorr0_2_11.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_6
            // 
            this.etbCorr0_2_6._AllowNegative = false;
            this.etbCorr0_2_6._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_6._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_6._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_6._BinaryDigits = -1;
            this.etbCorr0_2_6._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_6._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_6._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_6._MaxValue = 65535D;
            this.etbCorr0_2_6._MinValue = 0D;
            this.etbCorr0_2_6._NumericPrecision = 0;
            this.etbCorr0_2_6._RoundValue = 0;
            this.etbCorr0_2_6._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_6._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_6.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_6.Location = new System.Drawing.Point(345, 127);
            this.etbCorr0_2_6.Name = "etbCorr0_2_6";
            this.etbCorr0_2_6.ShowLeadingZeroesForHex = false;
            this.etbCorr0_2_6.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_6.TabIndex = 133;
            this.etbCorr0_2_6.Text = "0";
            this.etbCorr0_2_6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_8
            // 
            this.etbCorr0_2_8._AllowNegative = false;
            this.etbCorr0_2_8._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_8._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_8._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_8._BinaryDigits = -1;
            this.etbCorr0_2_8._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_8._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_8._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_8._MaxValue = 65535D;
            this.etbCorr0_2_8._MinValue = 0D;
            this.etbCorr0_2_8._NumericPrecision = 0;
            this.etbCorr0_2_8._RoundValue = 0;
            this.etbCorr0_2_8._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_8._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_8.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_8.Location = new System.Drawing.Point(457, 127);
            this.etbCorr0_2_8.Name = "etbCorr0_2_8";
            this.etbCorr0_2_8.ShowLeadingZeroesForHex = false;
            this.etbCorr0_2_8.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_8.TabIndex = 135;
            this.etbCorr0_2_8.Text = "0";
            this.etbCorr0_2_8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_7
            // 
            this.etbCorr0_2_7._AllowNegative = false;
            this.etbCorr0_2_7._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_7._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_7._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_7._BinaryDigits = -1;
            this.etbCorr0_2_7._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_7._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_7._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_7._MaxValue = 65535D;
            this.etbCorr0_2_7._MinValue = 0D;
            this.etbCorr0_2_7._NumericPrecision = 0;
            this.etbCorr0_2_7._RoundValue = 0;
            this.etbCorr0_2_7._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_7._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_7.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_7.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_7.Location = new System.Drawing.Point(401, 127);
            this.etbCorr0_2_7.Name = "etbCorr0_2_7";
            this.etbCorr0_2_7.ShowLeadingZeroesForHex = false;
            this.etbCorr0_2_7.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_7.TabIndex = 134;
            this.etbCorr0_2_7.Text = "0";
            this.etbCorr0_2_7.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_1_6
            // 
            this.etbCorr0_1_6._AllowNegative = false;
            this.etbCorr0_1_6._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_6._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_6._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_6._BinaryDigits = -1;
            this.etbCorr0_1_6._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_6._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_6._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_6._MaxValue = 65535D;
            this.etbCorr0_1_6._MinValue = 0D;
            this.etbCorr0_1_6._NumericPrecision = 0;
            this.etbCorr0_1_6._RoundValue = 0;
            this.etbCorr0_1_6._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_6._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_6.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_6.Location = new System.Drawing.Point(345, 77);
            this.etbCorr0_1_6.Name = "etbCorr0_1_6";
            this.etbCorr0_1_6.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_6.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_6.TabIndex = 119;
            this.etbCorr0_1_6.Text = "0";
            this.etbCorr0_1_6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_1_8
            // 
            this.etbCorr0_1_8._AllowNegative = false;
            this.etbCorr0_1_8._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_8._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_8._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_8._BinaryDigits = -1;
            this.etbCorr0_1_8._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_8._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_8._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_8._MaxValue = 65535D;
            this.etbCorr0_1_8._MinValue = 0D;
            this.etbCorr0_1_8._NumericPrecision = 0;
            this.etbCorr0_1_8._RoundValue = 0;
            this.etbCorr0_1_8._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_8._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_8.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_8.Location = new System.Drawing.Point(457, 77);
            this.etbCorr0_1_8.Name = "etbCorr0_1_8";
            this.etbCorr0_1_8.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_8.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_8.TabIndex = 121;
            this.etbCorr0_1_8.Text = "0";
            this.etbCorr0_1_8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_1_7
            // 
            this.etbCorr0_1_7._AllowNegative = false;
            this.etbCorr0_1_7._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_7._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_7._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_7._BinaryDigits = -1;
            this.etbCorr0_1_7._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_7._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_7._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_7._MaxValue = 65535D;
            this.etbCorr0_1_7._MinValue = 0D;
            this.etbCorr0_1_7._NumericPrecision = 0;
            this.etbCorr0_1_7._RoundValue = 0;
            this.etbCorr0_1_7._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_7._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_7.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_7.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_7.Location = new System.Drawing.Point(401, 77);
            this.etbCorr0_1_7.Name = "etbCorr0_1_7";
            this.etbCorr0_1_7.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_7.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_7.TabIndex = 120;
            this.etbCorr0_1_7.Text = "0";
            this.etbCorr0_1_7.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_6
            // 
            this.etbCorr0_0_6._AllowNegative = false;
            this.etbCorr0_0_6._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_6._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_6._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_6._BinaryDigits = -1;
            this.etbCorr0_0_6._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_6._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_6._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_6._MaxValue = 65535D;
            this.etbCorr0_0_6._MinValue = 0D;
            this.etbCorr0_0_6._NumericPrecision = 0;
            this.etbCorr0_0_6._RoundValue = 0;
            this.etbCorr0_0_6._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_6._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_6.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_6.Location = new System.Drawing.Point(345, 27);
            this.etbCorr0_0_6.Name = "etbCorr0_0_6";
            this.etbCorr0_0_6.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_6.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_6.TabIndex = 106;
            this.etbCorr0_0_6.Text = "0";
            this.etbCorr0_0_6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_8
            // 
            this.etbCorr0_0_8._AllowNegative = false;
            this.etbCorr0_0_8._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_8._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_8._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_8._BinaryDigits = -1;
            this.etbCorr0_0_8._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_8._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_8._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_8._MaxValue = 65535D;
            this.etbCorr0_0_8._MinValue = 0D;
            this.etbCorr0_0_8._NumericPrecision = 0;
            this.etbCorr0_0_8._RoundValue = 0;
            this.etbCorr0_0_8._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_8._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_8.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_8.Location = new System.Drawing.Point(457, 27);
            this.etbCorr0_0_8.Name = "etbCorr0_0_8";
            this.etbCorr0_0_8.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_8.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_8.TabIndex = 108;
            this.etbCorr0_0_8.Text = "0";
            this.etbCorr0_0_8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_7
            // 
            this.etbCorr0_0_7._AllowNegative = false;
            this.etbCorr0_0_7._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_7._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_7._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_7._BinaryDigits = -1;
            this.etbCorr0_0_7._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_7._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_7._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_7._MaxValue = 65535D;
            this.etbCorr0_0_7._MinValue = 0D;
            this.etbCorr0_0_7._NumericPrecision = 0;
            this.etbCorr0_0_7._RoundValue = 0;
            this.etbCorr0_0_7._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_7._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_7.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_7.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_7.Location = new System.Drawing.Point(401, 27);
            this.etbCorr0_0_7.Name = "etbCorr0_0_7";
            this.etbCorr0_0_7.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_7.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_7.TabIndex = 107;
            this.etbCorr0_0_7.Text = "0";
            this.etbCorr0_0_7.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_3
            // 
            this.etbCorr0_2_3._AllowNegative = false;
            this.etbCorr0_2_3._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_3._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_3._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_3._BinaryDigits = -1;
            this.etbCorr0_2_3._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_3._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_3._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_3._MaxValue = 65535D;
            this.etbCorr0_2_3._MinValue = 0D;
            this.etbCorr0_2_3._NumericPrecision = 0;
            this.etbCorr0_2_3._RoundValue = 0;
            this.etbCorr0_2_3._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_3._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_3.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_3.Location = new System.Drawing.Point(177, 127);
            this.etbCorr0_2_3.Name = "etbCorr0_2_3";
            this.etbCorr0_2_3.ShowLeadingZeroesForHex = false;
            this.etbCorr0_2_3.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_3.TabIndex = 130;
            this.etbCorr0_2_3.Text = "0";
            this.etbCorr0_2_3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_5
            // 
            this.etbCorr0_2_5._AllowNegative = false;
            this.etbCorr0_2_5._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_5._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_5._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_5._BinaryDigits = -1;
            this.etbCorr0_2_5._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_5._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_5._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_5._MaxValue = 65535D;
            this.etbCorr0_2_5._MinValue = 0D;
            this.etbCorr0_2_5._NumericPrecision = 0;
            this.etbCorr0_2_5._RoundValue = 0;
            this.etbCorr0_2_5._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_5._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_5.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_5.Location = new System.Drawing.Point(289, 127);
            this.etbCorr0_2_5.Name = "etbCorr0_2_5";
            this.etbCorr0_2_5.ShowLeadingZeroesForHex = false;
            this.etbCorr0_2_5.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_5.TabIndex = 132;
            this.etbCorr0_2_5.Text = "0";
            this.etbCorr0_2_5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_4
            // 
            this.etbCorr0_2_4._AllowNegative = false;
            this.etbCorr0_2_4._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_4._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_4._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_4._BinaryDigits = -1;
            this.etbCorr0_2_4._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_4._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_4._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_4._MaxValue = 65535D;
            this.etbCorr0_2_4._MinValue = 0D;
            this.etbCorr0_2_4._NumericPrecision = 0;
            this.etbCorr0_2_4._RoundValue = 0;
            this.etbCorr0_2_4._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_4._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_4.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_4.Location = new System.Drawing.Point(233, 127);
            this.etbCorr0_2_4.Name = "etbCorr0_2_4";
            this.etbCorr0_2_4.ShowLeadingZeroesForHex = false;
            this.etbCorr0_2_4.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_4.TabIndex = 131;
            this.etbCorr0_2_4.Text = "0";
            this.etbCorr0_2_4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_1_3
            // 
            this.etbCorr0_1_3._AllowNegative = false;
            this.etbCorr0_1_3._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_3._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_3._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_3._BinaryDigits = -1;
            this.etbCorr0_1_3._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_3._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_3._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_3._MaxValue = 65535D;
            this.etbCorr0_1_3._MinValue = 0D;
            this.etbCorr0_1_3._NumericPrecision = 0;
            this.etbCorr0_1_3._RoundValue = 0;
            this.etbCorr0_1_3._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_3._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_3.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_3.Location = new System.Drawing.Point(177, 77);
            this.etbCorr0_1_3.Name = "etbCorr0_1_3";
            this.etbCorr0_1_3.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_3.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_3.TabIndex = 116;
            this.etbCorr0_1_3.Text = "0";
            this.etbCorr0_1_3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_1_5
            // 
            this.etbCorr0_1_5._AllowNegative = false;
            this.etbCorr0_1_5._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_5._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_5._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_5._BinaryDigits = -1;
            this.etbCorr0_1_5._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_5._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_5._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_5._MaxValue = 65535D;
            this.etbCorr0_1_5._MinValue = 0D;
            this.etbCorr0_1_5._NumericPrecision = 0;
            this.etbCorr0_1_5._RoundValue = 0;
            this.etbCorr0_1_5._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_5._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_5.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_5.Location = new System.Drawing.Point(289, 77);
            this.etbCorr0_1_5.Name = "etbCorr0_1_5";
            this.etbCorr0_1_5.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_5.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_5.TabIndex = 118;
            this.etbCorr0_1_5.Text = "0";
            this.etbCorr0_1_5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_1_4
            // 
            this.etbCorr0_1_4._AllowNegative = false;
            this.etbCorr0_1_4._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_4._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_4._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_4._BinaryDigits = -1;
            this.etbCorr0_1_4._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_4._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_4._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_4._MaxValue = 65535D;
            this.etbCorr0_1_4._MinValue = 0D;
            this.etbCorr0_1_4._NumericPrecision = 0;
            this.etbCorr0_1_4._RoundValue = 0;
            this.etbCorr0_1_4._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_4._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_4.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_4.Location = new System.Drawing.Point(233, 77);
            this.etbCorr0_1_4.Name = "etbCorr0_1_4";
            this.etbCorr0_1_4.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_4.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_4.TabIndex = 117;
            this.etbCorr0_1_4.Text = "0";
            this.etbCorr0_1_4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_3
            // 
            this.etbCorr0_0_3._AllowNegative = false;
            this.etbCorr0_0_3._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_3._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_3._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_3._BinaryDigits = -1;
            this.etbCorr0_0_3._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_3._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_3._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_3._MaxValue = 65535D;
            this.etbCorr0_0_3._MinValue = 0D;
            this.etbCorr0_0_3._NumericPrecision = 0;
            this.etbCorr0_0_3._RoundValue = 0;
            this.etbCorr0_0_3._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_3._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_3.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_3.Location = new System.Drawing.Point(177, 27);
            this.etbCorr0_0_3.Name = "etbCorr0_0_3";
            this.etbCorr0_0_3.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_3.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_3.TabIndex = 103;
            this.etbCorr0_0_3.Text = "0";
            this.etbCorr0_0_3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_5
            // 
            this.etbCorr0_0_5._AllowNegative = false;
            this.etbCorr0_0_5._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_5._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_5._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_5._BinaryDigits = -1;
            this.etbCorr0_0_5._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_5._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_5._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_5._MaxValue = 65535D;
            this.etbCorr0_0_5._MinValue = 0D;
            this.etbCorr0_0_5._NumericPrecision = 0;
            this.etbCorr0_0_5._RoundValue = 0;
            this.etbCorr0_0_5._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_5._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_5.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_5.Location = new System.Drawing.Point(289, 27);
            this.etbCorr0_0_5.Name = "etbCorr0_0_5";
            this.etbCorr0_0_5.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_5.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_5.TabIndex = 105;
            this.etbCorr0_0_5.Text = "0";
            this.etbCorr0_0_5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_4
            // 
            this.etbCorr0_0_4._AllowNegative = false;
            this.etbCorr0_0_4._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_4._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_4._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_4._BinaryDigits = -1;
            this.etbCorr0_0_4._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_4._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_4._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_4._MaxValue = 65535D;
            this.etbCorr0_0_4._MinValue = 0D;
            this.etbCorr0_0_4._NumericPrecision = 0;
            this.etbCorr0_0_4._RoundValue = 0;
            this.etbCorr0_0_4._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_4._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_4.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_4.Location = new System.Drawing.Point(233, 27);
            this.etbCorr0_0_4.Name = "etbCorr0_0_4";
            this.etbCorr0_0_4.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_4.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_4.TabIndex = 104;
            this.etbCorr0_0_4.Text = "0";
            this.etbCorr0_0_4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_1_9
            // 
            this.etbCorr0_1_9._AllowNegative = false;
            this.etbCorr0_1_9._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_9._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_9._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_9._BinaryDigits = -1;
            this.etbCorr0_1_9._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_9._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_9._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_9._MaxValue = 65535D;
            this.etbCorr0_1_9._MinValue = 0D;
            this.etbCorr0_1_9._NumericPrecision = 0;
            this.etbCorr0_1_9._RoundValue = 0;
            this.etbCorr0_1_9._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_9._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_9.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_9.Location = new System.Drawing.Point(513, 77);
            this.etbCorr0_1_9.Name = "etbCorr0_1_9";
            this.etbCorr0_1_9.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_9.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_9.TabIndex = 122;
            this.etbCorr0_1_9.Text = "0";
            this.etbCorr0_1_9.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_1_10
            // 
            this.etbCorr0_1_10._AllowNegative = false;
            this.etbCorr0_1_10._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_10._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_10._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_10._BinaryDigits = -1;
            this.etbCorr0_1_10._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_10._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_10._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_10._MaxValue = 65535D;
            this.etbCorr0_1_10._MinValue = 0D;
            this.etbCorr0_1_10._NumericPrecision = 0;
            this.etbCorr0_1_10._RoundValue = 0;
            this.etbCorr0_1_10._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_10._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_10.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_10.Location = new System.Drawing.Point(569, 77);
            this.etbCorr0_1_10.Name = "etbCorr0_1_10";
            this.etbCorr0_1_10.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_10.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_10.TabIndex = 123;
            this.etbCorr0_1_10.Text = "0";
            this.etbCorr0_1_10.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_10
            // 
            this.etbCorr0_2_10._AllowNegative = false;
            this.etbCorr0_2_10._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_10._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_10._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_10._BinaryDigits = -1;
            this.etbCorr0_2_10._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_10._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_10._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_10._MaxValue = 65535D;
            this.etbCorr0_2_10._MinValue = 0D;
            this.etbCorr0_2_10._NumericPrecision = 0;
            this.etbCorr0_2_10._RoundValue = 0;
            this.etbCorr0_2_10._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_10._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_10.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_10.Location = new System.Drawing.Point(569, 127);
            this.etbCorr0_2_10.Name = "etbCorr0_2_10";
            this.etbCorr0_2_10.ShowLeadingZeroesForHex = false;
            this.etbCorr0_2_10.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_10.TabIndex = 137;
            this.etbCorr0_2_10.Text = "0";
            this.etbCorr0_2_10.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_9
            // 
            this.etbCorr0_0_9._AllowNegative = false;
            this.etbCorr0_0_9._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_9._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_9._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_9._BinaryDigits = -1;
            this.etbCorr0_0_9._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_9._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_9._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_9._MaxValue = 65535D;
            this.etbCorr0_0_9._MinValue = 0D;
            this.etbCorr0_0_9._NumericPrecision = 0;
            this.etbCorr0_0_9._RoundValue = 0;
            this.etbCorr0_0_9._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_9._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_9.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_9.Location = new System.Drawing.Point(513, 27);
            this.etbCorr0_0_9.Name = "etbCorr0_0_9";
            this.etbCorr0_0_9.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_9.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_9.TabIndex = 109;
            this.etbCorr0_0_9.Text = "0";
            this.etbCorr0_0_9.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_10
            // 
            this.etbCorr0_0_10._AllowNegative = false;
            this.etbCorr0_0_10._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_10._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_10._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_10._BinaryDigits = -1;
            this.etbCorr0_0_10._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_10._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_10._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_10._MaxValue = 65535D;
            this.etbCorr0_0_10._MinValue = 0D;
            this.etbCorr0_0_10._NumericPrecision = 0;
            this.etbCorr0_0_10._RoundValue = 0;
            this.etbCorr0_0_10._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_10._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_10.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_10.Location = new System.Drawing.Point(569, 27);
            this.etbCorr0_0_10.Name = "etbCorr0_0_10";
            this.etbCorr0_0_10.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_10.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_10.TabIndex = 110;
            this.etbCorr0_0_10.Text = "0";
            this.etbCorr0_0_10.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_9
            // 
            this.etbCorr0_2_9._AllowNegative = false;
            this.etbCorr0_2_9._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_9._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_9._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_9._BinaryDigits = -1;
            this.etbCorr0_2_9._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_9._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_9._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_9._MaxValue = 65535D;
            this.etbCorr0_2_9._MinValue = 0D;
            this.etbCorr0_2_9._NumericPrecision = 0;
            this.etbCorr0_2_9._RoundValue = 0;
            this.etbCorr0_2_9._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_9._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_9.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_9.Location = new System.Drawing.Point(513, 127);
            this.etbCorr0_2_9.Name = "etbCorr0_2_9";
            this.etbCorr0_2_9.ShowLeadingZeroesForHex = false;
            this.etbCorr0_2_9.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_9.TabIndex = 136;
            this.etbCorr0_2_9.Text = "0";
            this.etbCorr0_2_9.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_0
            // 
            this.etbCorr0_2_0._AllowNegative = false;
            this.etbCorr0_2_0._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_0._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_0._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_0._BinaryDigits = -1;
            this.etbCorr0_2_0._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_0._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_0._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_0._MaxValue = 65535D;
            this.etbCorr0_2_0._MinValue = 0D;
            this.etbCorr0_2_0._NumericPrecision = 0;
            this.etbCorr0_2_0._RoundValue = 0;
            this.etbCorr0_2_0._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_0._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_0.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_0.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_0.Location = new System.Drawing.Point(9, 127);
            this.etbCorr0_2_0.Name = "etbCorr0_2_0";
            this.etbCorr0_2_0.ShowLeadingZeroesForHex = false;
        }
    }
}
