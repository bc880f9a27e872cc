namespace GarroVik.HSTouchTool
{
    partial class FrmMain
    {
		#region Verwendete Windows Form-Designer-Funktionen 

		private void InitializeComponentPart7()
		{
            this.etbCorr0_2_0.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_0.TabIndex = 127;
            this.etbCorr0_2_0.Text = "0";
            this.etbCorr0_2_0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_2
            // 
            this.etbCorr0_2_2._AllowNegative = false;
            this.etbCorr0_2_2._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_2._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_2._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_2._BinaryDigits = -1;
            this.etbCorr0_2_2._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_2._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_2._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_2._MaxValue = 65535D;
            this.etbCorr0_2_2._MinValue = 0D;
            this.etbCorr0_2_2._NumericPrecision = 0;
            this.etbCorr0_2_2._RoundValue = 0;
            this.etbCorr0_2_2._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_2._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_2.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_2.Location = new System.Drawing.Point(121, 127);
            this.etbCorr0_2_2.Name = "etbCorr0_2_2";
            this.etbCorr0_2_2.ShowLeadingZeroesForHex = false;
            this.etbCorr0_2_2.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_2.TabIndex = 129;
            this.etbCorr0_2_2.Text = "0";
            this.etbCorr0_2_2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_2_1
            // 
            this.etbCorr0_2_1._AllowNegative = false;
            this.etbCorr0_2_1._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_2_1._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_2_1._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_2_1._BinaryDigits = -1;
            this.etbCorr0_2_1._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_2_1._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_2_1._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_2_1._MaxValue = 65535D;
            this.etbCorr0_2_1._MinValue = 0D;
            this.etbCorr0_2_1._NumericPrecision = 0;
            this.etbCorr0_2_1._RoundValue = 0;
            this.etbCorr0_2_1._TimeSpanWrongKeyError = 250;
            this.etbCorr0_2_1._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_2_1.BackColor = System.Drawing.Color.White;
            this.etbCorr0_2_1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_2_1.Location = new System.Drawing.Point(65, 127);
            this.etbCorr0_2_1.Name = "etbCorr0_2_1";
            this.etbCorr0_2_1.ShowLeadingZeroesForHex = false;
            this.etbCorr0_2_1.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_2_1.TabIndex = 128;
            this.etbCorr0_2_1.Text = "0";
            this.etbCorr0_2_1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_1_0
            // 
            this.etbCorr0_1_0._AllowNegative = false;
            this.etbCorr0_1_0._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_0._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_0._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_0._BinaryDigits = -1;
            this.etbCorr0_1_0._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_0._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_0._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_0._MaxValue = 65535D;
            this.etbCorr0_1_0._MinValue = 0D;
            this.etbCorr0_1_0._NumericPrecision = 0;
            this.etbCorr0_1_0._RoundValue = 0;
            this.etbCorr0_1_0._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_0._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_0.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_0.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_0.Location = new System.Drawing.Point(9, 77);
            this.etbCorr0_1_0.Name = "etbCorr0_1_0";
            this.etbCorr0_1_0.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_0.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_0.TabIndex = 113;
            this.etbCorr0_1_0.Text = "0";
            this.etbCorr0_1_0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_1_2
            // 
            this.etbCorr0_1_2._AllowNegative = false;
            this.etbCorr0_1_2._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_2._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_2._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_2._BinaryDigits = -1;
            this.etbCorr0_1_2._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_2._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_2._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_2._MaxValue = 65535D;
            this.etbCorr0_1_2._MinValue = 0D;
            this.etbCorr0_1_2._NumericPrecision = 0;
            this.etbCorr0_1_2._RoundValue = 0;
            this.etbCorr0_1_2._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_2._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_2.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_2.Location = new System.Drawing.Point(121, 77);
            this.etbCorr0_1_2.Name = "etbCorr0_1_2";
            this.etbCorr0_1_2.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_2.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_2.TabIndex = 115;
            this.etbCorr0_1_2.Text = "0";
            this.etbCorr0_1_2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_1_1
            // 
            this.etbCorr0_1_1._AllowNegative = false;
            this.etbCorr0_1_1._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_1_1._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_1_1._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_1_1._BinaryDigits = -1;
            this.etbCorr0_1_1._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_1_1._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_1_1._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_1_1._MaxValue = 65535D;
            this.etbCorr0_1_1._MinValue = 0D;
            this.etbCorr0_1_1._NumericPrecision = 0;
            this.etbCorr0_1_1._RoundValue = 0;
            this.etbCorr0_1_1._TimeSpanWrongKeyError = 250;
            this.etbCorr0_1_1._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_1_1.BackColor = System.Drawing.Color.White;
            this.etbCorr0_1_1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_1_1.Location = new System.Drawing.Point(65, 77);
            this.etbCorr0_1_1.Name = "etbCorr0_1_1";
            this.etbCorr0_1_1.ShowLeadingZeroesForHex = false;
            this.etbCorr0_1_1.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_1_1.TabIndex = 114;
            this.etbCorr0_1_1.Text = "0";
            this.etbCorr0_1_1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_0
            // 
            this.etbCorr0_0_0._AllowNegative = false;
            this.etbCorr0_0_0._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_0._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_0._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_0._BinaryDigits = -1;
            this.etbCorr0_0_0._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_0._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_0._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_0._MaxValue = 65535D;
            this.etbCorr0_0_0._MinValue = 0D;
            this.etbCorr0_0_0._NumericPrecision = 0;
            this.etbCorr0_0_0._RoundValue = 0;
            this.etbCorr0_0_0._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_0._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_0.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_0.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_0.Location = new System.Drawing.Point(9, 27);
            this.etbCorr0_0_0.Name = "etbCorr0_0_0";
            this.etbCorr0_0_0.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_0.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_0.TabIndex = 100;
            this.etbCorr0_0_0.Text = "0";
            this.etbCorr0_0_0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_2
            // 
            this.etbCorr0_0_2._AllowNegative = false;
            this.etbCorr0_0_2._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_2._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_2._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_2._BinaryDigits = -1;
            this.etbCorr0_0_2._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_2._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_2._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_2._MaxValue = 65535D;
            this.etbCorr0_0_2._MinValue = 0D;
            this.etbCorr0_0_2._NumericPrecision = 0;
            this.etbCorr0_0_2._RoundValue = 0;
            this.etbCorr0_0_2._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_2._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_2.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_2.Location = new System.Drawing.Point(121, 27);
            this.etbCorr0_0_2.Name = "etbCorr0_0_2";
            this.etbCorr0_0_2.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_2.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_2.TabIndex = 102;
            this.etbCorr0_0_2.Text = "0";
            this.etbCorr0_0_2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr0_0_1
            // 
            this.etbCorr0_0_1._AllowNegative = false;
            this.etbCorr0_0_1._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr0_0_1._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr0_0_1._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr0_0_1._BinaryDigits = -1;
            this.etbCorr0_0_1._BinarySpaceCharDividerPosition = 8;
            this.etbCorr0_0_1._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr0_0_1._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr0_0_1._MaxValue = 65535D;
            this.etbCorr0_0_1._MinValue = 0D;
            this.etbCorr0_0_1._NumericPrecision = 0;
            this.etbCorr0_0_1._RoundValue = 0;
            this.etbCorr0_0_1._TimeSpanWrongKeyError = 250;
            this.etbCorr0_0_1._UseNumberFormatGroupSeparator = true;
            this.etbCorr0_0_1.BackColor = System.Drawing.Color.White;
            this.etbCorr0_0_1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr0_0_1.Location = new System.Drawing.Point(65, 27);
            this.etbCorr0_0_1.Name = "etbCorr0_0_1";
            this.etbCorr0_0_1.ShowLeadingZeroesForHex = false;
            this.etbCorr0_0_1.Size = new System.Drawing.Size(50, 20);
            this.etbCorr0_0_1.TabIndex = 101;
            this.etbCorr0_0_1.Text = "0";
            this.etbCorr0_0_1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // enhancedDrawingArea1
            // 
            this.enhancedDrawingArea1.ActiveTool = GarroVik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea.DrawToolType.Pointer;
            this.enhancedDrawingArea1.BackColor = System.Drawing.Color.AliceBlue;
            this.enhancedDrawingArea1.DrawColor = System.Drawing.Color.Red;
            this.enhancedDrawingArea1.DrawingPenType = GarroVik.UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.Pen_Black_Width_1;
            this.enhancedDrawingArea1.GraphicsList = null;
            this.enhancedDrawingArea1.LimitObjectsToDrawingArea = true;
            this.enhancedDrawingArea1.Location = new System.Drawing.Point(18, 18);
            this.enhancedDrawingArea1.Margin = new System.Windows.Forms.Padding(5);
            this.enhancedDrawingArea1.Name = "enhancedDrawingArea1";
            this.enhancedDrawingArea1.Owner = null;
            this.enhancedDrawingArea1.SelectedColor = System.Drawing.Color.Blue;
            this.enhancedDrawingArea1.SelectedPenType = GarroVik.UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.Pen_Blue_Width_2;
            this.enhancedDrawingArea1.Size = new System.Drawing.Size(768, 186);
            this.enhancedDrawingArea1.TabIndex = 54;
            this.enhancedDrawingArea1.UnSelectedColor = System.Drawing.Color.Black;
            this.enhancedDrawingArea1.UnSelectedPenType = GarroVik.UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.Pen_Black_Width_1_3;
            this.enhancedDrawingArea1.UserAddingSelectedColor = System.Drawing.Color.Blue;
            this.enhancedDrawingArea1.UserAddingSelectedPenType = GarroVik.UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.Pen_Black_Width_1;
            this.enhancedDrawingArea1.UserAddingUnSelectedColor = System.Drawing.Color.Black;
            this.enhancedDrawingArea1.UserAddingUnSelectedPenType = GarroVik.UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.Pen_Black_Width_1;
            // 
            // pictureBox1
            // 
            this.pictureBox1.BackColor = System.Drawing.Color.DimGray;
            this.pictureBox1.Location = new System.Drawing.Point(15, 15);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(774, 192);
            this.pictureBox1.TabIndex = 52;
            this.pictureBox1.TabStop = false;
            // 
            // tbCorrectionFactWidget1
            // 
            this.tbCorrectionFactWidget1.BackColor = System.Drawing.Color.AliceBlue;
            this.tbCorrectionFactWidget1.Controls.Add(this.label15);
            this.tbCorrectionFactWidget1.Controls.Add(this.gbCorrectionFactorWidget1);
            this.tbCorrectionFactWidget1.Controls.Add(this.enhancedDrawingArea2);
            this.tbCorrectionFactWidget1.Controls.Add(this.pictureBox2);
            this.tbCorrectionFactWidget1.Location = new System.Drawing.Point(4, 25);
            this.tbCorrectionFactWidget1.Name = "tbCorrectionFactWidget1";
            this.tbCorrectionFactWidget1.Size = new System.Drawing.Size(1012, 233);
            this.tbCorrectionFactWidget1.TabIndex = 3;
            this.tbCorrectionFactWidget1.Text = "Correction Factor Widget 1";
            // 
            // label15
            // 
            this.label15.AutoEllipsis = true;
            this.label15.AutoSize = true;
            this.label15.BackColor = System.Drawing.Color.WhiteSmoke;
            this.label15.Font = new System.Drawing.Font("Arial", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label15.Location = new System.Drawing.Point(730, 20);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(56, C_CRITICAL_NUMBER_OF_BUTTONS);
            this.label15.TabIndex = 83;
            this.label15.Text = "GARROVIK";
            // 
            // gbCorrectionFactorWidget1
            // 
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_4_10);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_3_10);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_0_10);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_2_10);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_1_10);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_4_9);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_4_8);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_3_9);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_3_8);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_2_9);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_2_8);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_1_9);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_1_8);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_0_9);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_0_8);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_4_5);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_4_7);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_4_6);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_3_5);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_3_7);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_3_6);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_2_5);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_2_7);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_2_6);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_1_5);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_1_7);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_1_6);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_0_5);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_0_7);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_0_6);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_4_4);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_4_3);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_3_4);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_3_3);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_2_4);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_2_3);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_1_4);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_1_3);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_0_4);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_0_3);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_4_0);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_4_2);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_4_1);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_3_0);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_3_2);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_3_1);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_2_0);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_2_2);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_2_1);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_1_0);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_1_2);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_1_1);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_0_0);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_0_2);
            this.gbCorrectionFactorWidget1.Controls.Add(this.etbCorr1_0_1);
            this.gbCorrectionFactorWidget1.Location = new System.Drawing.Point(33, 27);
            this.gbCorrectionFactorWidget1.Name = "gbCorrectionFactorWidget1";
            this.gbCorrectionFactorWidget1.Size = new System.Drawing.Size(740, 170);
            this.gbCorrectionFactorWidget1.TabIndex = 81;
            this.gbCorrectionFactorWidget1.TabStop = false;
            this.gbCorrectionFactorWidget1.Text = "Correction Factors";
            // 
            // etbCorr1_4_10
            // 
            this.etbCorr1_4_10._AllowNegative = false;
            this.etbCorr1_4_10._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_4_10._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_4_10._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_4_10._BinaryDigits = -1;
            this.etbCorr1_4_10._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_4_10._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_4_10._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_4_10._MaxValue = 65535D;
            this.etbCorr1_4_10._MinValue = 0D;
            this.etbCorr1_4_10._NumericPrecision = 0;
            this.etbCorr1_4_10._RoundValue = 0;
            this.etbCorr1_4_10._TimeSpanWrongKeyError = 250;
            this.etbCorr1_4_10._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_4_10.BackColor = System.Drawing.Color.White;
            this.etbCorr1_4_10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_4_10.Location = new System.Drawing.Point(671, 131);
            this.etbCorr1_4_10.Name = "etbCorr1_4_10";
            this.etbCorr1_4_10.ShowLeadingZeroesForHex = false;
            this.etbCorr1_4_10.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_4_10.TabIndex = 254;
            this.etbCorr1_4_10.Text = "0";
            this.etbCorr1_4_10.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_3_10
            // 
            this.etbCorr1_3_10._AllowNegative = false;
            this.etbCorr1_3_10._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_3_10._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_3_10._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_3_10._BinaryDigits = -1;
            this.etbCorr1_3_10._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_3_10._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_3_10._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_3_10._MaxValue = 65535D;
            this.etbCorr1_3_10._MinValue = 0D;
            this.etbCorr1_3_10._NumericPrecision = 0;
            this.etbCorr1_3_10._RoundValue = 0;
            this.etbCorr1_3_10._TimeSpanWrongKeyError = 250;
            this.etbCorr1_3_10._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_3_10.BackColor = System.Drawing.Color.White;
            this.etbCorr1_3_10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_3_10.Location = new System.Drawing.Point(671, 105);
            this.etbCorr1_3_10.Name = "etbCorr1_3_10";
            this.etbCorr1_3_10.ShowLeadingZeroesForHex = false;
            this.etbCorr1_3_10.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_3_10.TabIndex = 243;
            this.etbCorr1_3_10.Text = "0";
            this.etbCorr1_3_10.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_0_10
            // 
            this.etbCorr1_0_10._AllowNegative = false;
            this.etbCorr1_0_10._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_0_10._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_0_10._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_0_10._BinaryDigits = -1;
            this.etbCorr1_0_10._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_0_10._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_0_10._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_0_10._MaxValue = 65535D;
            this.etbCorr1_0_10._MinValue = 0D;
            this.etbCorr1_0_10._NumericPrecision = 0;
            this.etbCorr1_0_10._RoundValue = 0;
            this.etbCorr1_0_10._TimeSpanWrongKeyError = 250;
            this.etbCorr1_0_10._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_0_10.BackColor = System.Drawing.Color.White;
            this.etbCorr1_0_10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_0_10.Location = new System.Drawing.Point(671, 27);
            this.etbCorr1_0_10.Name = "etbCorr1_0_10";
            this.etbCorr1_0_10.ShowLeadingZeroesForHex = false;
            this.etbCorr1_0_10.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_0_10.TabIndex = 210;
            this.etbCorr1_0_10.Text = "0";
            this.etbCorr1_0_10.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_2_10
            // 
            this.etbCorr1_2_10._AllowNegative = false;
            this.etbCorr1_2_10._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_2_10._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_2_10._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_2_10._BinaryDigits = -1;
            this.etbCorr1_2_10._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_2_10._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_2_10._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_2_10._MaxValue = 65535D;
            this.etbCorr1_2_10._MinValue = 0D;
            this.etbCorr1_2_10._NumericPrecision = 0;
            this.etbCorr1_2_10._RoundValue = 0;
            this.etbCorr1_2_10._TimeSpanWrongKeyError = 250;
            this.etbCorr1_2_10._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_2_10.BackColor = System.Drawing.Color.White;
            this.etbCorr1_2_10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_2_10.Location = new System.Drawing.Point(671, 79);
            this.etbCorr1_2_10.Name = "etbCorr1_2_10";
            this.etbCorr1_2_10.ShowLeadingZeroesForHex = false;
            this.etbCorr1_2_10.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_2_10.TabIndex = 232;
            this.etbCorr1_2_10.Text = "0";
            this.etbCorr1_2_10.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_1_10
            // 
            this.etbCorr1_1_10._AllowNegative = false;
            this.etbCorr1_1_10._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_1_10._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_1_10._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_1_10._BinaryDigits = -1;
            this.etbCorr1_1_10._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_1_10._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_1_10._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_1_10._MaxValue = 65535D;
            this.etbCorr1_1_10._MinValue = 0D;
            this.etbCorr1_1_10._NumericPrecision = 0;
            this.etbCorr1_1_10._RoundValue = 0;
            this.etbCorr1_1_10._TimeSpanWrongKeyError = 250;
            this.etbCorr1_1_10._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_1_10.BackColor = System.Drawing.Color.White;
            this.etbCorr1_1_10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_1_10.Location = new System.Drawing.Point(671, 53);
            this.etbCorr1_1_10.Name = "etbCorr1_1_10";
            this.etbCorr1_1_10.ShowLeadingZeroesForHex = false;
            this.etbCorr1_1_10.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_1_10.TabIndex = 221;
            this.etbCorr1_1_10.Text = "0";
            this.etbCorr1_1_10.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_4_9
            // 
            this.etbCorr1_4_9._AllowNegative = false;
            this.etbCorr1_4_9._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_4_9._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_4_9._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_4_9._BinaryDigits = -1;
            this.etbCorr1_4_9._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_4_9._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_4_9._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_4_9._MaxValue = 65535D;
            this.etbCorr1_4_9._MinValue = 0D;
            this.etbCorr1_4_9._NumericPrecision = 0;
            this.etbCorr1_4_9._RoundValue = 0;
            this.etbCorr1_4_9._TimeSpanWrongKeyError = 250;
            this.etbCorr1_4_9._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_4_9.BackColor = System.Drawing.Color.White;
            this.etbCorr1_4_9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_4_9.Location = new System.Drawing.Point(606, 131);
            this.etbCorr1_4_9.Name = "etbCorr1_4_9";
            this.etbCorr1_4_9.ShowLeadingZeroesForHex = false;
            this.etbCorr1_4_9.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_4_9.TabIndex = 253;
            this.etbCorr1_4_9.Text = "0";
            this.etbCorr1_4_9.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_4_8
            // 
            this.etbCorr1_4_8._AllowNegative = false;
            this.etbCorr1_4_8._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_4_8._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_4_8._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_4_8._BinaryDigits = -1;
            this.etbCorr1_4_8._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_4_8._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_4_8._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_4_8._MaxValue = 65535D;
            this.etbCorr1_4_8._MinValue = 0D;
            this.etbCorr1_4_8._NumericPrecision = 0;
            this.etbCorr1_4_8._RoundValue = 0;
            this.etbCorr1_4_8._TimeSpanWrongKeyError = 250;
            this.etbCorr1_4_8._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_4_8.BackColor = System.Drawing.Color.White;
            this.etbCorr1_4_8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_4_8.Location = new System.Drawing.Point(541, 131);
            this.etbCorr1_4_8.Name = "etbCorr1_4_8";
            this.etbCorr1_4_8.ShowLeadingZeroesForHex = false;
            this.etbCorr1_4_8.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_4_8.TabIndex = 252;
            this.etbCorr1_4_8.Text = "0";
            this.etbCorr1_4_8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_3_9
            // 
            this.etbCorr1_3_9._AllowNegative = false;
            this.etbCorr1_3_9._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_3_9._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_3_9._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_3_9._BinaryDigits = -1;
            this.etbCorr1_3_9._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_3_9._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_3_9._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_3_9._MaxValue = 65535D;
            this.etbCorr1_3_9._MinValue = 0D;
            this.etbCorr1_3_9._NumericPrecision = 0;
            this.etbCorr1_3_9._RoundValue = 0;
            this.etbCorr1_3_9._TimeSpanWrongKeyError = 250;
            this.etbCorr1_3_9._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_3_9.BackColor = System.Drawing.Color.White;
            this.etbCorr1_3_9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_3_9.Location = new System.Drawing.Point(606, 105);
            this.etbCorr1_3_9.Name = "etbCorr1_3_9";
            this.etbCorr1_3_9.ShowLeadingZeroesForHex = false;
            this.etbCorr1_3_9.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_3_9.TabIndex = 242;
            this.etbCorr1_3_9.Text = "0";
            this.etbCorr1_3_9.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_3_8
            // 
            this.etbCorr1_3_8._AllowNegative = false;
            this.etbCorr1_3_8._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_3_8._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_3_8._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_3_8._BinaryDigits = -1;
            this.etbCorr1_3_8._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_3_8._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_3_8._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_3_8._MaxValue = 65535D;
            this.etbCorr1_3_8._MinValue = 0D;
            this.etbCorr1_3_8._NumericPrecision = 0;
            this.etbCorr1_3_8._RoundValue = 0;
            this.etbCorr1_3_8._TimeSpanWrongKeyError = 250;
            this.etbCorr1_3_8._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_3_8.BackColor = System.Drawing.Color.White;
            this.etbCorr1_3_8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_3_8.Location = new System.Drawing.Point(541, 105);
            this.etbCorr1_3_8.Name = "etbCorr1_3_8";
            this.etbCorr1_3_8.ShowLeadingZeroesForHex = false;
            this.etbCorr1_3_8.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_3_8.TabIndex = 241;
            this.etbCorr1_3_8.Text = "0";
            this.etbCorr1_3_8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_2_9
            // 
            this.etbCorr1_2_9._AllowNegative = false;
            this.etbCorr1_2_9._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_2_9._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_2_9._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_2_9._BinaryDigits = -1;
            this.etbCorr1_2_9._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_2_9._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_2_9._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_2_9._MaxValue = 65535D;
            this.etbCorr1_2_9._MinValue = 0D;
            this.etbCorr1_2_9._NumericPrecision = 0;
            this.etbCorr1_2_9._RoundValue = 0;
            this.etbCorr1_2_9._TimeSpanWrongKeyError = 250;
            this.etbCorr1_2_9._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_2_9.BackColor = System.Drawing.Color.White;
            this.etbCorr1_2_9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_2_9.Location = new System.Drawing.Point(606, 79);
            this.etbCorr1_2_9.Name = "etbCorr1_2_9";
            this.etbCorr1_2_9.ShowLeadingZeroesForHex = false;
            this.etbCorr1_2_9.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_2_9.TabIndex = 231;
            this.etbCorr1_2_9.Text = "0";
            this.etbCorr1_2_9.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_2_8
            // 
            this.etbCorr1_2_8._AllowNegative = false;
            this.etbCorr1_2_8._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_2_8._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_2_8._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_2_8._BinaryDigits = -1;
            this.etbCorr1_2_8._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_2_8._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_2_8._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_2_8._MaxValue = 65535D;
            this.etbCorr1_2_8._MinValue = 0D;
            this.etbCorr1_2_8._NumericPrecision = 0;
            this.etbCorr1_2_8._RoundValue = 0;
            this.etbCorr1_2_8._TimeSpanWrongKeyError = 250;
            this.etbCorr1_2_8._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_2_8.BackColor = System.Drawing.Color.White;
            this.etbCorr1_2_8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_2_8.Location = new System.Drawing.Point(541, 79);
            this.etbCorr1_2_8.Name = "etbCorr1_2_8";
            this.etbCorr1_2_8.ShowLeadingZeroesForHex = false;
            this.etbCorr1_2_8.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_2_8.TabIndex = 230;
            this.etbCorr1_2_8.Text = "0";
            this.etbCorr1_2_8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_1_9
            // 
            this.etbCorr1_1_9._AllowNegative = false;
            this.etbCorr1_1_9._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_1_9._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_1_9._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_1_9._BinaryDigits = -1;
            this.etbCorr1_1_9._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_1_9._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_1_9._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_1_9._MaxValue = 65535D;
            this.etbCorr1_1_9._MinValue = 0D;
            this.etbCorr1_1_9._NumericPrecision = 0;
            this.etbCorr1_1_9._RoundValue = 0;
            this.etbCorr1_1_9._TimeSpanWrongKeyError = 250;
            this.etbCorr1_1_9._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_1_9.BackColor = System.Drawing.Color.White;
            this.etbCorr1_1_9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_1_9.Location = new System.Drawing.Point(606, 53);
            this.etbCorr1_1_9.Name = "etbCorr1_1_9";
            this.etbCorr1_1_9.ShowLeadingZeroesForHex = false;
            this.etbCorr1_1_9.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_1_9.TabIndex = 220;
            this.etbCorr1_1_9.Text = "0";
            this.etbCorr1_1_9.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_1_8
            // 
            this.etbCorr1_1_8._AllowNegative = false;
            this.etbCorr1_1_8._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_1_8._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_1_8._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_1_8._BinaryDigits = -1;
            this.etbCorr1_1_8._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_1_8._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_1_8._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_1_8._MaxValue = 65535D;
            this.etbCorr1_1_8._MinValue = 0D;
            this.etbCorr1_1_8._NumericPrecision = 0;
            this.etbCorr1_1_8._RoundValue = 0;
            this.etbCorr1_1_8._TimeSpanWrongKeyError = 250;
            this.etbCorr1_1_8._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_1_8.BackColor = System.Drawing.Color.White;
            this.etbCorr1_1_8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_1_8.Location = new System.Drawing.Point(541, 53);
            this.etbCorr1_1_8.Name = "etbCorr1_1_8";
            this.etbCorr1_1_8.ShowLeadingZeroesForHex = false;
            this.etbCorr1_1_8.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_1_8.TabIndex = 219;
            this.etbCorr1_1_8.Text = "0";
            this.etbCorr1_1_8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_0_9
            // 
            this.etbCorr1_0_9._AllowNegative = false;
            this.etbCorr1_0_9._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_0_9._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_0_9._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_0_9._BinaryDigits = -1;
            this.etbCorr1_0_9._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_0_9._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_0_9._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_0_9._MaxValue = 65535D;
            this.etbCorr1_0_9._MinValue = 0D;
            this.etbCorr1_0_9._NumericPrecision = 0;
            this.etbCorr1_0_9._RoundValue = 0;
            this.etbCorr1_0_9._TimeSpanWrongKeyError = 250;
            this.etbCorr1_0_9._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_0_9.BackColor = System.Drawing.Color.White;
            this.etbCorr1_0_9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_0_9.Location = new System.Drawing.Point(606, 27);
            this.etbCorr1_0_9.Name = "etbCorr1_0_9";
            this.etbCorr1_0_9.ShowLeadingZeroesForHex = false;
            this.etbCorr1_0_9.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_0_9.TabIndex = 209;
            this.etbCorr1_0_9.Text = "0";
            this.etbCorr1_0_9.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_0_8
            // 
            this.etbCorr1_0_8._AllowNegative = false;
            this.etbCorr1_0_8._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_0_8._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_0_8._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_0_8._BinaryDigits = -1;
            this.etbCorr1_0_8._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_0_8._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_0_8._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_0_8._MaxValue = 65535D;
            this.etbCorr1_0_8._MinValue = 0D;
            this.etbCorr1_0_8._NumericPrecision = 0;
            this.etbCorr1_0_8._RoundValue = 0;
            this.etbCorr1_0_8._TimeSpanWrongKeyError = 250;
            this.etbCorr1_0_8._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_0_8.BackColor = System.Drawing.Color.White;
            this.etbCorr1_0_8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_0_8.Location = new System.Drawing.Point(541, 27);
            this.etbCorr1_0_8.Name = "etbCorr1_0_8";
            this.etbCorr1_0_8.ShowLeadingZeroesForHex = false;
            this.etbCorr1_0_8.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_0_8.TabIndex = 208;
            this.etbCorr1_0_8.Text = "0";
            this.etbCorr1_0_8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_4_5
            // 
            this.etbCorr1_4_5._AllowNegative = false;
            this.etbCorr1_4_5._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_4_5._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_4_5._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_4_5._BinaryDigits = -1;
            this.etbCorr1_4_5._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_4_5._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_4_5._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_4_5._MaxValue = 65535D;
            this.etbCorr1_4_5._MinValue = 0D;
            this.etbCorr1_4_5._NumericPrecision = 0;
            this.etbCorr1_4_5._RoundValue = 0;
            this.etbCorr1_4_5._TimeSpanWrongKeyError = 250;
            this.etbCorr1_4_5._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_4_5.BackColor = System.Drawing.Color.White;
            this.etbCorr1_4_5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_4_5.Location = new System.Drawing.Point(346, 131);
            this.etbCorr1_4_5.Name = "etbCorr1_4_5";
            this.etbCorr1_4_5.ShowLeadingZeroesForHex = false;
            this.etbCorr1_4_5.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_4_5.TabIndex = 249;
            this.etbCorr1_4_5.Text = "0";
            this.etbCorr1_4_5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_4_7
            // 
            this.etbCorr1_4_7._AllowNegative = false;
            this.etbCorr1_4_7._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_4_7._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_4_7._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_4_7._BinaryDigits = -1;
            this.etbCorr1_4_7._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_4_7._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_4_7._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_4_7._MaxValue = 65535D;
            this.etbCorr1_4_7._MinValue = 0D;
            this.etbCorr1_4_7._NumericPrecision = 0;
            this.etbCorr1_4_7._RoundValue = 0;
            this.etbCorr1_4_7._TimeSpanWrongKeyError = 250;
            this.etbCorr1_4_7._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_4_7.BackColor = System.Drawing.Color.White;
            this.etbCorr1_4_7.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_4_7.Location = new System.Drawing.Point(476, 131);
            this.etbCorr1_4_7.Name = "etbCorr1_4_7";
            this.etbCorr1_4_7.ShowLeadingZeroesForHex = false;
            this.etbCorr1_4_7.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_4_7.TabIndex = 251;
            this.etbCorr1_4_7.Text = "0";
            this.etbCorr1_4_7.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_4_6
            // 
            this.etbCorr1_4_6._AllowNegative = false;
            this.etbCorr1_4_6._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_4_6._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_4_6._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_4_6._BinaryDigits = -1;
            this.etbCorr1_4_6._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_4_6._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_4_6._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_4_6._MaxValue = 65535D;
            this.etbCorr1_4_6._MinValue = 0D;
            this.etbCorr1_4_6._NumericPrecision = 0;
            this.etbCorr1_4_6._RoundValue = 0;
            this.etbCorr1_4_6._TimeSpanWrongKeyError = 250;
            this.etbCorr1_4_6._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_4_6.BackColor = System.Drawing.Color.White;
            this.etbCorr1_4_6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_4_6.Location = new System.Drawing.Point(411, 131);
            this.etbCorr1_4_6.Name = "etbCorr1_4_6";
            this.etbCorr1_4_6.ShowLeadingZeroesForHex = false;
            this.etbCorr1_4_6.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_4_6.TabIndex = 250;
            this.etbCorr1_4_6.Text = "0";
            this.etbCorr1_4_6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_3_5
            // 
            this.etbCorr1_3_5._AllowNegative = false;
            this.etbCorr1_3_5._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_3_5._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_3_5._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_3_5._BinaryDigits = -1;
            this.etbCorr1_3_5._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_3_5._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_3_5._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_3_5._MaxValue = 65535D;
            this.etbCorr1_3_5._MinValue = 0D;
            this.etbCorr1_3_5._NumericPrecision = 0;
            this.etbCorr1_3_5._RoundValue = 0;
            this.etbCorr1_3_5._TimeSpanWrongKeyError = 250;
            this.etbCorr1_3_5._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_3_5.BackColor = System.Drawing.Color.White;
            this.etbCorr1_3_5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_3_5.Location = new System.Drawing.Point(346, 105);
            this.etbCorr1_3_5.Name = "etbCorr1_3_5";
            this.etbCorr1_3_5.ShowLeadingZeroesForHex = false;
            this.etbCorr1_3_5.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_3_5.TabIndex = 238;
            this.etbCorr1_3_5.Text = "0";
            this.etbCorr1_3_5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_3_7
            // 
            this.etbCorr1_3_7._AllowNegative = false;
            this.etbCorr1_3_7._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_3_7._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_3_7._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_3_7._BinaryDigits = -1;
            this.etbCorr1_3_7._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_3_7._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_3_7._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_3_7._MaxValue = 65535D;
            this.etbCorr1_3_7._MinValue = 0D;
            this.etbCorr1_3_7._NumericPrecision = 0;
            this.etbCorr1_3_7._RoundValue = 0;
            this.etbCorr1_3_7._TimeSpanWrongKeyError = 250;
            this.etbCorr1_3_7._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_3_7.BackColor = System.Drawing.Color.White;
            this.etbCorr1_3_7.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_3_7.Location = new System.Drawing.Point(476, 105);
            this.etbCorr1_3_7.Name = "etbCorr1_3_7";
            this.etbCorr1_3_7.ShowLeadingZeroesForHex = false;
            this.etbCorr1_3_7.Size = new System.Drawing.Size(50, 20);
            this.etbCorr1_3_7.TabIndex = 240;
            this.etbCorr1_3_7.Text = "0";
            this.etbCorr1_3_7.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbCorr1_3_6
            // 
            this.etbCorr1_3_6._AllowNegative = false;
            this.etbCorr1_3_6._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbCorr1_3_6._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbCorr1_3_6._BackColorNoError = System.Drawing.Color.White;
            this.etbCorr1_3_6._BinaryDigits = -1;
            this.etbCorr1_3_6._BinarySpaceCharDividerPosition = 8;
            this.etbCorr1_3_6._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbCorr1_3_6._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbCorr1_3_6._MaxValue = 65535D;
            this.etbCorr1_3_6._MinValue = 0D;
            this.etbCorr1_3_6._NumericPrecision = 0;
            this.etbCorr1_3_6._RoundValue = 0;
            this.etbCorr1_3_6._TimeSpanWrongKeyError = 250;
            this.etbCorr1_3_6._UseNumberFormatGroupSeparator = true;
            this.etbCorr1_3_6.BackColor = System.Drawing.Color.White;
            this.etbCorr1_3_6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbCorr1_3_6.Location = new System.Drawing.Point(411, 105);
            this.etbCorr1_3_6.Name = "etbCorr1_3_6";
            this.etbCorr1_3_6.ShowLeadingZeroesForHex = false;
            this.etbCorr1_3_6.Size = new System.Drawing.Size(50, 20);
        }

        #endregion

    }
}
