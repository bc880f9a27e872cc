namespace GarroVik.HSTouchTool
{
    public partial class FrmMain : GarroVik.UserControls.clsDPIAwarenessForm, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.IForm
    {
        private void InitializeComponentPart9()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmMain));
            // 
            // enhancedDrawingArea2
            // 
            this.enhancedDrawingArea2.Owner = null;
            this.enhancedDrawingArea2.SelectedColor = System.Drawing.Color.Blue;
            this.enhancedDrawingArea2.SelectedPenType = UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.DashDotDotPen;
            this.enhancedDrawingArea2.Size = new System.Drawing.Size(768, 186);
            this.enhancedDrawingArea2.TabIndex = 84;
            this.enhancedDrawingArea2.UnSelectedColor = System.Drawing.Color.Black;
            this.enhancedDrawingArea2.UnSelectedPenType = UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.DotPen;
            this.enhancedDrawingArea2.UserAddingSelectedColor = System.Drawing.Color.Blue;
            this.enhancedDrawingArea2.UserAddingSelectedPenType = UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.UndefinedPen;
            this.enhancedDrawingArea2.UserAddingUnSelectedColor = System.Drawing.Color.Black;
            this.enhancedDrawingArea2.UserAddingUnSelectedPenType = UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.UndefinedPen;

            // 
            // pictureBox2
            // 
            this.pictureBox2.BackColor = System.Drawing.Color.DimGray;
            this.pictureBox2.Location = new System.Drawing.Point(15, 15);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(774, 192);
            this.pictureBox2.TabIndex = 82;
            this.pictureBox2.TabStop = false;

            // 
            // lblHintText
            // 
            this.lblHintText.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F);
            this.lblHintText.ForeColor = System.Drawing.Color.RoyalBlue;
            this.lblHintText.Location = new System.Drawing.Point(413, 200);
            this.lblHintText.Name = "lblHintText";
            this.lblHintText.Size = new System.Drawing.Size(310, 82);
            this.lblHintText.TabIndex = 48;
            this.lblHintText.Text = "While drawing or modifying a red framed button, the button is in a volatile state. \r" +
    "\nUse 'Add' to add the button to the button list or draw a new button to get rid o" +
    "f it.";

            // 
            // gbListViewView
            // 
            this.gbListViewView.Controls.Add(this.rbList);
            this.gbListViewView.Controls.Add(this.rbGroup);
            this.gbListViewView.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F);
            this.gbListViewView.ForeColor = System.Drawing.Color.RoyalBlue;
            this.gbListViewView.Location = new System.Drawing.Point(575, 0);
            this.gbListViewView.Name = "gbListViewView";
            this.gbListViewView.Size = new System.Drawing.Size(147, 56);
            this.gbListViewView.TabIndex = 5;
            this.gbListViewView.TabStop = false;
            this.gbListViewView.Text = "ListView Style";

            // 
            // rbList
            // 
            this.rbList.AutoSize = true;
            this.rbList.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rbList.Location = new System.Drawing.Point(93, 22);
            this.rbList.Name = "rbList";
            this.rbList.Size = new System.Drawing.Size(48, 19);
            this.rbList.TabIndex = 1;
            this.rbList.TabStop = true;
            this.rbList.Text = "List";
            this.rbList.UseVisualStyleBackColor = true;
            this.rbList.CheckedChanged += new System.EventHandler(this.RbList_CheckedChanged);

            // 
            // rbGroup
            // 
            this.rbGroup.AutoSize = true;
            this.rbGroup.Checked = true;
            this.rbGroup.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rbGroup.Location = new System.Drawing.Point(7, 22);
            this.rbGroup.Name = "rbGroup";
            this.rbGroup.Size = new System.Drawing.Size(64, 19);
            this.rbGroup.TabIndex = 0;
            this.rbGroup.TabStop = true;
            this.rbGroup.Text = "Group";
            this.rbGroup.UseVisualStyleBackColor = true;
            this.rbGroup.CheckedChanged += new System.EventHandler(this.RbGroup_CheckedChanged);

            // 
            // lblHint
            // 
            this.lblHint.AutoSize = true;
            this.lblHint.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F);
            this.lblHint.Location = new System.Drawing.Point(413, 179);
            this.lblHint.Name = "lblHint";
            this.lblHint.Size = new System.Drawing.Size(52, 13);
            this.lblHint.TabIndex = 47;
            this.lblHint.Text = "Attention:";

            // 
            // btnModify
            // 
            this.btnModify.BackColor = System.Drawing.SystemColors.Control;
            this.btnModify.Enabled = false;
            this.btnModify.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnModify.Image = global::GarroVik.HSTouchTool.Properties.Resources.breakpoint_into;
            this.btnModify.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnModify.Location = new System.Drawing.Point(414, 118);
            this.btnModify.Name = "btnModify";
            this.btnModify.Size = new System.Drawing.Size(150, 52);
            this.btnModify.TabIndex = 2;
            this.btnModify.Text = "Modify    ";
            this.btnModify.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnModify.UseVisualStyleBackColor = false;
            this.btnModify.Click += new System.EventHandler(this.BtnModify_Click);

            // 
            // btnClear
            // 
            this.btnClear.BackColor = System.Drawing.SystemColors.Control;
            this.btnClear.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnClear.Image = global::GarroVik.HSTouchTool.Properties.Resources.breakpoints_delete;
            this.btnClear.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnClear.Location = new System.Drawing.Point(573, 117);
            this.btnClear.Name = "btnClear";
            this.btnClear.Size = new System.Drawing.Size(150, 52);
            this.btnClear.TabIndex = 4;
            this.btnClear.Text = "    Clear";
            this.btnClear.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnClear.UseVisualStyleBackColor = false;
            this.btnClear.Click += new System.EventHandler(this.BtnClear_Click);

            // 
            // lvButtonList
            // 
            this.lvButtonList.Activation = System.Windows.Forms.ItemActivation.OneClick;
            this.lvButtonList.HideSelection = false;
            this.lvButtonList.Location = new System.Drawing.Point(731, 32);
            this.lvButtonList.MultiSelect = false;
            this.lvButtonList.Name = "lvButtonList";
            this.lvButtonList.Size = new System.Drawing.Size(324, 250);
            this.lvButtonList.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lvButtonList.TabIndex = 11;
            this.lvButtonList.UseCompatibleStateImageBehavior = false;
            this.lvButtonList.ItemActivate += new System.EventHandler(this.LvButtonList_ItemActivate);
            this.lvButtonList.ItemMouseHover += new System.Windows.Forms.ListViewItemMouseHoverEventHandler(this.LvButtonList_ItemMouseHover);
            this.lvButtonList.SelectedIndexChanged += new System.EventHandler(this.LvButtonList_SelectedIndexChanged);

            // 
            // btnRemove
            // 
            this.btnRemove.BackColor = System.Drawing.SystemColors.Control;
            this.btnRemove.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnRemove.Image = global::GarroVik.HSTouchTool.Properties.Resources.breakpoint_delete;
            this.btnRemove.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnRemove.Location = new System.Drawing.Point(573, 60);
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Size = new System.Drawing.Size(150, 52);
            this.btnRemove.TabIndex = 3;
            this.btnRemove.Text = "    Delete";
            this.btnRemove.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnRemove.UseVisualStyleBackColor = false;
            this.btnRemove.Click += new System.EventHandler(this.BtnRemove_Click);

            // 
            // btnNew
            // 
            this.btnNew.BackColor = System.Drawing.SystemColors.Control;
            this.btnNew.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnNew.Image = global::GarroVik.HSTouchTool.Properties.Resources.breakpoint_new;
            this.btnNew.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnNew.Location = new System.Drawing.Point(414, 4);
            this.btnNew.Name = "btnNew";
            this.btnNew.Size = new System.Drawing.Size(150, 52);
            this.btnNew.TabIndex = 0;
            this.btnNew.Text = "New    ";
            this.btnNew.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnNew.UseVisualStyleBackColor = false;
            this.btnNew.Click += new System.EventHandler(this.BtnNew_Click);

            // 
            // btnAdd
            // 
            this.btnAdd.BackColor = System.Drawing.SystemColors.Control;
            this.btnAdd.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAdd.Image = global::GarroVik.HSTouchTool.Properties.Resources.breakpoint_add;
            this.btnAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnAdd.Location = new System.Drawing.Point(414, 61);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(150, 52);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Add    ";
            this.btnAdd.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnAdd.UseVisualStyleBackColor = false;
            this.btnAdd.Click += new System.EventHandler(this.BtnAdd_Click);

            // 
            // elbButtonList
            // 
            this.elbButtonList._GradientMode = GarroVik.UserControls.EnhancedLabel.GradientModeEnum.HorizontalTwoLines;
            this.elbButtonList.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.elbButtonList.Location = new System.Drawing.Point(730, 4);
            this.elbButtonList.Name = "elbButtonList";
            this.elbButtonList.Size = new System.Drawing.Size(324, 24);
            this.elbButtonList.TabIndex = 40;
            this.elbButtonList.Text = "Button List";
            this.elbButtonList.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;

            // 
            // gbNewButton
            // 
            this.gbNewButton.BackColor = System.Drawing.Color.LightYellow;
            this.gbNewButton.Controls.Add(this.etbTopLeftX1);
            this.gbNewButton.Controls.Add(this.pbButton);
            this.gbNewButton.Controls.Add(this.cmbFunctionSelector);
            this.gbNewButton.Controls.Add(this.btnButton);
            this.gbNewButton.Controls.Add(this.lblButton);
            this.gbNewButton.Controls.Add(this.lblHeightSpot);
            this.gbNewButton.Controls.Add(this.lblWidthSpot);
            this.gbNewButton.Controls.Add(this.lblHeight);
            this.gbNewButton.Controls.Add(this.lblWidth);
            this.gbNewButton.Controls.Add(this.etbHeight);
            this.gbNewButton.Controls.Add(this.etbWidth);
            this.gbNewButton.Controls.Add(this.lblLeftTopSpot);
            this.gbNewButton.Controls.Add(this.lblRightBottomSpot);
            this.gbNewButton.Controls.Add(this.lblY2);
            this.gbNewButton.Controls.Add(this.lblX2);
            this.gbNewButton.Controls.Add(this.lblX1);
            this.gbNewButton.Controls.Add(this.lblY1);
            this.gbNewButton.Controls.Add(this.etbTopLeftY1);
            this.gbNewButton.Controls.Add(this.etbBottomRightX2);
            this.gbNewButton.Controls.Add(this.etbBottomRightY2);
            this.gbNewButton.Controls.Add(this.lblButtonlBackground);
            this.gbNewButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.gbNewButton.ForeColor = System.Drawing.Color.Black;
            this.gbNewButton.Location = new System.Drawing.Point(6, 4);
            this.gbNewButton.Name = "gbNewButton";
            this.gbNewButton.Size = new System.Drawing.Size(400, 280);
            this.gbNewButton.TabIndex = 38;
            this.gbNewButton.TabStop = false;

            // 
            // etbWidth
            // 
            this.etbWidth._AllowNegative = false;
            this.etbWidth._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbWidth._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbWidth._BackColorNoError = System.Drawing.Color.WhiteSmoke;
            this.etbWidth._BinaryDigits = -1;
            this.etbWidth._BinarySpaceCharDividerPosition = 8;
            this.etbWidth._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbWidth._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.INTEGER;
            this.etbWidth._MaxValue = 255D;
            this.etbWidth._MinValue = 0D;
            this.etbWidth._NumericPrecision = 0;
            this.etbWidth._RoundValue = 0;
            this.etbWidth._TimeSpanWrongKeyError = 250;
            this.etbWidth._UseNumberFormatGroupSeparator = true;
            this.etbWidth.BackColor = System.Drawing.Color.WhiteSmoke;
            this.etbWidth.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbWidth.Location = new System.Drawing.Point(212, 53);
            this.etbWidth.Name = "etbWidth";
            this.etbWidth.ShowLeadingZeroesForHex = false;
            this.etbWidth.Size = new System.Drawing.Size(64, 20);
            this.etbWidth.TabIndex = 5;
            this.etbWidth.Text = "0";
            this.etbWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.etbWidth.TextChanged += new System.EventHandler(this.etbWidth_TextChanged);
            this.etbWidth.Validating += new System.ComponentModel.CancelEventHandler(this.EtbWidth_Validating);

            // 
            // etbHeight
            // 
            this.etbHeight._AllowNegative = false;
            this.etbHeight._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbHeight._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbHeight._BackColorNoError = System.Drawing.Color.WhiteSmoke;
            this.etbHeight._BinaryDigits = -1;
            this.etbHeight._BinarySpaceCharDividerPosition = 8;
            this.etbHeight._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbHeight._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.INTEGER;
            this.etbHeight._MaxValue = 255D;
            this.etbHeight._MinValue = 0D;
            this.etbHeight._NumericPrecision = 0;
            this.etbHeight._RoundValue = 0;
            this.etbHeight._TimeSpanWrongKeyError = 250;
            this.etbHeight._UseNumberFormatGroupSeparator = true;
            this.etbHeight.BackColor = System.Drawing.Color.WhiteSmoke;
            this.etbHeight.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbHeight.Location = new System.Drawing.Point(43, 196);
            this.etbHeight.Name = "etbHeight";
            this.etbHeight.ShowLeadingZeroesForHex = false;
            this.etbHeight.Size = new System.Drawing.Size(64, 20);
            this.etbHeight.TabIndex = 4;
            this.etbHeight.Text = "0";
            this.etbHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.etbHeight.Validating += new System.ComponentModel.CancelEventHandler(this.EtbHeight_Validating);

            // 
            // lblX1
            // 
            this.lblX1.AutoSize = true;
            this.lblX1.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblX1.ForeColor = System.Drawing.Color.Blue;
            this.lblX1.Location = new System.Drawing.Point(6, 73);
            this.lblX1.Name = "lblX1";
            this.lblX1.Size = new System.Drawing.Size(36, 24);
            this.lblX1.TabIndex = 33;
            this.lblX1.Text = "X1";

            // 
            // lblY1
            // 
            this.lblY1.AutoSize = true;
            this.lblY1.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblY1.ForeColor = System.Drawing.Color.Blue;
            this.lblY1.Location = new System.Drawing.Point(69, 47);
            this.lblY1.Name = "lblY1";
            this.lblY1.Size = new System.Drawing.Size(34, 24);
            this.lblY1.TabIndex = 0;
            this.lblY1.Text = "Y1";

            // 
            // lblX2
            // 
            this.lblX2.AutoSize = true;
            this.lblX2.BackColor = System.Drawing.Color.Transparent;
            this.lblX2.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblX2.ForeColor = System.Drawing.Color.Red;
            this.lblX2.Location = new System.Drawing.Point(353, 197);
            this.lblX2.Name = "lblX2";
            this.lblX2.Size = new System.Drawing.Size(36, 24);
            this.lblX2.TabIndex = 34;
            this.lblX2.Text = "X2";

            // 
            // lblY2
            // 
            this.lblY2.AutoSize = true;
            this.lblY2.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblY2.ForeColor = System.Drawing.Color.Red;
            this.lblY2.Location = new System.Drawing.Point(289, 223);
            this.lblY2.Name = "lblY2";
            this.lblY2.Size = new System.Drawing.Size(34, 24);
            this.lblY2.TabIndex = 3;
            this.lblY2.Text = "Y2";

            // 
            // lblLeftTopSpot
            // 
            this.lblLeftTopSpot.BackColor = System.Drawing.Color.Blue;
            this.lblLeftTopSpot.Location = new System.Drawing.Point(116, 84);
            this.lblLeftTopSpot.Name = "lblLeftTopSpot";
            this.lblLeftTopSpot.Size = new System.Drawing.Size(10, 10);
            this.lblLeftTopSpot.TabIndex = 36;

            // 
            // lblRightBottomSpot
            // 
            this.lblRightBottomSpot.BackColor = System.Drawing.Color.Red;
            this.lblRightBottomSpot.Location = new System.Drawing.Point(266, 205);
            this.lblRightBottomSpot.Name = "lblRightBottomSpot";
            this.lblRightBottomSpot.Size = new System.Drawing.Size(10, 10);
            this.lblRightBottomSpot.TabIndex = 37;

            // 
            // etbBottomRightX2
            // 
            this.etbBottomRightX2._AllowNegative = false;
            this.etbBottomRightX2._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbBottomRightX2._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbBottomRightX2._BackColorNoError = System.Drawing.Color.White;
            this.etbBottomRightX2._BinaryDigits = -1;
            this.etbBottomRightX2._BinarySpaceCharDividerPosition = 8;
            this.etbBottomRightX2._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbBottomRightX2._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.INTEGER;
            this.etbBottomRightX2._MaxValue = 255D;
            this.etbBottomRightX2._MinValue = 0D;
            this.etbBottomRightX2._NumericPrecision = 0;
            this.etbBottomRightX2._RoundValue = 0;
            this.etbBottomRightX2._TimeSpanWrongKeyError = 250;
            this.etbBottomRightX2._UseNumberFormatGroupSeparator = true;
            this.etbBottomRightX2.BackColor = System.Drawing.Color.White;
            this.etbBottomRightX2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbBottomRightX2.Location = new System.Drawing.Point(287, 200);
            this.etbBottomRightX2.Name = "etbBottomRightX2";
            this.etbBottomRightX2.ShowLeadingZeroesForHex = false;
            this.etbBottomRightX2.Size = new System.Drawing.Size(64, 20);
            this.etbBottomRightX2.TabIndex = 3;
            this.etbBottomRightX2.Text = "0";
            this.etbBottomRightX2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.etbBottomRightX2.Validating += new System.ComponentModel.CancelEventHandler(this.EtbBottomRightX2_Validating);

            // 
            // etbBottomRightY2
            // 
            this.etbBottomRightY2._AllowNegative = false;
            this.etbBottomRightY2._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbBottomRightY2._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbBottomRightY2._BackColorNoError = System.Drawing.Color.White;
            this.etbBottomRightY2._BinaryDigits = -1;
            this.etbBottomRightY2._BinarySpaceCharDividerPosition = 8;
            this.etbBottomRightY2._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbBottomRightY2._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.INTEGER;
            this.etbBottomRightY2._MaxValue = 255D;
            this.etbBottomRightY2._MinValue = 0D;
            this.etbBottomRightY2._NumericPrecision = 0;
            this.etbBottomRightY2._RoundValue = 0;
            this.etbBottomRightY2._TimeSpanWrongKeyError = 250;
            this.etbBottomRightY2._UseNumberFormatGroupSeparator = true;
            this.etbBottomRightY2.BackColor = System.Drawing.Color.White;
            this.etbBottomRightY2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbBottomRightY2.Location = new System.Drawing.Point(220, 225);
            this.etbBottomRightY2.Name = "etbBottomRightY2";
            this.etbBottomRightY2.ShowLeadingZeroesForHex = false;
            this.etbBottomRightY2.Size = new System.Drawing.Size(64, 20);
            this.etbBottomRightY2.TabIndex = 2;
            this.etbBottomRightY2.Text = "0";
            this.etbBottomRightY2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.etbBottomRightY2.Validating += new System.ComponentModel.CancelEventHandler(this.EtbBottomRightY2_Validating);


            // 
            // etbTopLeftY1
            // 
            this.etbTopLeftY1._AllowNegative = false;
            this.etbTopLeftY1._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbTopLeftY1._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbTopLeftY1._BackColorNoError = System.Drawing.Color.White;
            this.etbTopLeftY1._BinaryDigits = -1;
            this.etbTopLeftY1._BinarySpaceCharDividerPosition = 8;
            this.etbTopLeftY1._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbTopLeftY1._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbTopLeftY1._MaxValue = 255D;
            this.etbTopLeftY1._MinValue = 0D;
            this.etbTopLeftY1._NumericPrecision = 0;
            this.etbTopLeftY1._RoundValue = 0;
            this.etbTopLeftY1._TimeSpanWrongKeyError = 250;
            this.etbTopLeftY1._UseNumberFormatGroupSeparator = true;
            this.etbTopLeftY1.BackColor = System.Drawing.Color.White;
            this.etbTopLeftY1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbTopLeftY1.Location = new System.Drawing.Point(110, 52);
            this.etbTopLeftY1.Name = "etbTopLeftY1";
            this.etbTopLeftY1.ShowLeadingZeroesForHex = false;
            this.etbTopLeftY1.Size = new System.Drawing.Size(64, 20);
            this.etbTopLeftY1.TabIndex = 1;
            this.etbTopLeftY1.Text = "0";
            this.etbTopLeftY1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.etbTopLeftY1.Validating += new System.ComponentModel.CancelEventHandler(this.EtbTopLeftY1_Validating);

            // 
            // etbTopLeftX1
            // 
            this.etbTopLeftX1._AllowNegative = false;
            this.etbTopLeftX1._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbTopLeftX1._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbTopLeftX1._BackColorNoError = System.Drawing.Color.White;
            this.etbTopLeftX1._BinaryDigits = -1;
            this.etbTopLeftX1._BinarySpaceCharDividerPosition = 8;
            this.etbTopLeftX1._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbTopLeftX1._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.INTEGER;
            this.etbTopLeftX1._MaxValue = 255D;
            this.etbTopLeftX1._MinValue = 0D;
            this.etbTopLeftX1._NumericPrecision = 0;
            this.etbTopLeftX1._RoundValue = 0;
            this.etbTopLeftX1._TimeSpanWrongKeyError = 250;
            this.etbTopLeftX1._UseNumberFormatGroupSeparator = true;
            this.etbTopLeftX1.BackColor = System.Drawing.Color.White;
            this.etbTopLeftX1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbTopLeftX1.Location = new System.Drawing.Point(43, 75);
            this.etbTopLeftX1.Name = "etbTopLeftX1";
            this.etbTopLeftX1.ShowLeadingZeroesForHex = false;
            this.etbTopLeftX1.Size = new System.Drawing.Size(64, 20);
            this.etbTopLeftX1.TabIndex = 0;
            this.etbTopLeftX1.Text = "0";
            this.etbTopLeftX1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.etbTopLeftX1.Validating += new System.ComponentModel.CancelEventHandler(this.EtbTopLeftX1_Validating);

            // 
            // pbButton
            // 
            this.pbButton.BackColor = System.Drawing.Color.Transparent;
            this.pbButton.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pbButton.Location = new System.Drawing.Point(172, 136);
            this.pbButton.Name = "pbButton";
            this.pbButton.Size = new System.Drawing.Size(48, 48);
            this.pbButton.TabIndex = 5;
            this.pbButton.TabStop = false;
            this.pbButton.Click += new System.EventHandler(this.PbButton_Click);

            // 
            // cmbFunctionSelector
            // 
            this.cmbFunctionSelector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbFunctionSelector.FormattingEnabled = true;
            this.cmbFunctionSelector.Location = new System.Drawing.Point(132, 102);
            this.cmbFunctionSelector.Name = "cmbFunctionSelector";
            this.cmbFunctionSelector.Size = new System.Drawing.Size(131, 21);
            this.cmbFunctionSelector.TabIndex = 6;
            this.cmbFunctionSelector.SelectedIndexChanged += new System.EventHandler(this.CmbFunctionSelector_SelectedIndexChanged);

            // 
            // btnButton
            // 
            this.btnButton.BackColor = System.Drawing.SystemColors.Control;
            this.btnButton.Enabled = false;
            this.btnButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnButton.Location = new System.Drawing.Point(121, 89);
            this.btnButton.Name = "btnButton";
            this.btnButton.Size = new System.Drawing.Size(150, 121);
            this.btnButton.TabIndex = 31;
            this.btnButton.UseVisualStyleBackColor = false;

            // 
            // lblButton
            // 
            this.lblButton.BackColor = System.Drawing.Color.DarkGray;
            this.lblButton.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblButton.Location = new System.Drawing.Point(119, 87);
            this.lblButton.Name = "lblButton";
            this.lblButton.Size = new System.Drawing.Size(154, 125);
            this.lblButton.TabIndex = 3;

            // 
            // lblHeightSpot
            // 
            this.lblHeightSpot.BackColor = System.Drawing.Color.Turquoise;
            this.lblHeightSpot.Location = new System.Drawing.Point(119, 206);
            this.lblHeightSpot.Name = "lblHeightSpot";
            this.lblHeightSpot.Size = new System.Drawing.Size(10, 10);
            this.lblHeightSpot.TabIndex = 43;

            // 
            // lblWidthSpot
            // 
            this.lblWidthSpot.BackColor = System.Drawing.Color.Turquoise;
            this.lblWidthSpot.Location = new System.Drawing.Point(267, 87);
            this.lblWidthSpot.Name = "lblWidthSpot";
            this.lblWidthSpot.Size = new System.Drawing.Size(10, 10);
            this.lblWidthSpot.TabIndex = 42;

            // 
            // lblHeight
            // 
            this.lblHeight.AutoSize = true;
            this.lblHeight.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblHeight.ForeColor = System.Drawing.Color.Turquoise;
            this.lblHeight.Location = new System.Drawing.Point(39, 222);
            this.lblHeight.Name = "lblHeight";
            this.lblHeight.Size = new System.Drawing.Size(71, 24);
            this.lblHeight.TabIndex = 41;
            this.lblHeight.Text = "Height";

            // 
            // lblWidth
            // 
            this.lblWidth.AutoSize = true;
            this.lblWidth.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblWidth.ForeColor = System.Drawing.Color.Turquoise;
            this.lblWidth.Location = new System.Drawing.Point(209, 23);
            this.lblWidth.Name = "lblWidth";
            this.lblWidth.Size = new System.Drawing.Size(63, 24);
            this.lblWidth.TabIndex = 40;
            this.lblWidth.Text = "Width";

            // 
            // lblButtonlBackground
            // 
            this.lblButtonlBackground.BackColor = System.Drawing.Color.LightYellow;
            this.lblButtonlBackground.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblButtonlBackground.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblButtonlBackground.Location = new System.Drawing.Point(0, 1);
            this.lblButtonlBackground.Name = "lblButtonlBackground";
            this.lblButtonlBackground.Size = new System.Drawing.Size(400, 278);
            this.lblButtonlBackground.TabIndex = 45;
            this.lblButtonlBackground.Text = "Button Designer";

            // 
            // lblPercentage
            // 
            this.lblPercentage.AutoSize = true;
            this.lblPercentage.BackColor = System.Drawing.Color.White;
            this.lblPercentage.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPercentage.ForeColor = System.Drawing.Color.Orange;
            this.lblPercentage.Location = new System.Drawing.Point(1027, 78);
            this.lblPercentage.Name = "lblPercentage";
            this.lblPercentage.Size = new System.Drawing.Size(23, 13);
            this.lblPercentage.TabIndex = 59;
            this.lblPercentage.Text = "0%";
            this.lblPercentage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblPercentage.Visible = false;

            // 
            // lblDeviceCount
            // 
            this.lblDeviceCount.AutoSize = true;
            this.lblDeviceCount.BackColor = System.Drawing.Color.White;
            this.lblDeviceCount.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDeviceCount.ForeColor = System.Drawing.Color.Orange;
            this.lblDeviceCount.Location = new System.Drawing.Point(884, 9);
            this.lblDeviceCount.Name = "lblDeviceCount";
            this.lblDeviceCount.Size = new System.Drawing.Size(27, 13);
            this.lblDeviceCount.TabIndex = 60;
            this.lblDeviceCount.Text = "1/1";
            this.lblDeviceCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblDeviceCount.Visible = false;

            // 
            // gbLine
            // 
            this.gbLine.BackColor = System.Drawing.Color.Black;
            this.gbLine.Enabled = false;
            this.gbLine.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.gbLine.Location = new System.Drawing.Point(0, 0);
            this.gbLine.Name = "gbLine";
            this.gbLine.Size = new System.Drawing.Size(1070, 1);
            this.gbLine.TabIndex = 58;
            this.gbLine.TabStop = false;

            // 
            // btnTest
            // 
            this.btnTest.BackColor = System.Drawing.SystemColors.Control;
            this.btnTest.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnTest.Location = new System.Drawing.Point(138, 3);
            this.btnTest.Name = "btnTest";
            this.btnTest.Size = new System.Drawing.Size(80, 52);
            this.btnTest.TabIndex = 42;
            this.btnTest.Text = "Test";
            this.btnTest.UseVisualStyleBackColor = false;
            this.btnTest.Visible = false;
            this.btnTest.Click += new System.EventHandler(this.BtnTest_Click);

            // 
            // btnTest2
            // 
            this.btnTest2.BackColor = System.Drawing.SystemColors.Control;
            this.btnTest2.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnTest2.Location = new System.Drawing.Point(219, 3);
            this.btnTest2.Name = "btnTest2";
            this.btnTest2.Size = new System.Drawing.Size(80, 52);
            this.btnTest2.TabIndex = 42;
            this.btnTest2.Text = "Test2";
            this.btnTest2.UseVisualStyleBackColor = false;
            this.btnTest2.Visible = false;
            this.btnTest2.Click += new System.EventHandler(this.BtnTest2_Click);

            // 
            // lblResults
            // 
            this.lblResults.Font = new System.Drawing.Font("Microsoft Sans Serif", 18F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblResults.Location = new System.Drawing.Point(110, 0);
            this.lblResults.Name = "lblResults";
            this.lblResults.Size = new System.Drawing.Size(768, 58);
            this.lblResults.TabIndex = 53;
            this.lblResults.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // epbProgress
            // 
            this.epbProgress._AutoProgressSpeed = 20;
            this.epbProgress._BackPointColor = System.Drawing.Color.Orange;
            this.epbProgress._BorderColor = System.Drawing.Color.AliceBlue;
            this.epbProgress._DefaultImage = null;
            this.epbProgress._IndicatorColor = System.Drawing.Color.DarkSlateGray;
            this.epbProgress._PointImage = null;
            this.epbProgress._Position = 0;
            this.epbProgress._ProgressBoxStyle = GarroVik.UserControls.EnhancedProgressbar.ProgressBorderStyleEnum.BORDERAROUND;
            this.epbProgress._ProgressType = GarroVik.UserControls.EnhancedProgressbar.ProgressTypeEnum.BOX;
            this.epbProgress.Location = new System.Drawing.Point(104, 60);
            this.epbProgress.Name = "epbProgress";
            this.epbProgress.Size = new System.Drawing.Size(820, 15);
            this.epbProgress.TabIndex = 49;
            // 
            // pbLD
            // 
            this.pbLD.Image = global::GarroVik.HSTouchTool.Properties.Resources.logo1001;
            this.pbLD.Location = new System.Drawing.Point(5, 2);
            this.pbLD.Name = "pbLD";
            this.pbLD.Size = new System.Drawing.Size(100, 98);
            this.pbLD.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pbLD.TabIndex = 52;
            this.pbLD.TabStop = false;
            // 
            // pbHSTouch2
            // 
            this.pbHSTouch2.Image = global::GarroVik.HSTouchTool.Properties.Resources.HS_schwarz_small;
            this.pbHSTouch2.Location = new System.Drawing.Point(869, -3);
            this.pbHSTouch2.Name = "pbHSTouch2";
            this.pbHSTouch2.Size = new System.Drawing.Size(200, 100);
            this.pbHSTouch2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbHSTouch2.TabIndex = 50;
            this.pbHSTouch2.TabStop = false;
            // 
            // pbHSTouch1
            // 
            this.pbHSTouch1.Image = global::GarroVik.HSTouchTool.Properties.Resources.HS_grau_small;
            this.pbHSTouch1.Location = new System.Drawing.Point(844, -10);
            this.pbHSTouch1.Name = "pbHSTouch1";
            this.pbHSTouch1.Size = new System.Drawing.Size(200, 100);
            this.pbHSTouch1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbHSTouch1.TabIndex = 51;
            this.pbHSTouch1.TabStop = false;
            // 
            // InnerEnhancedTextbox
            // 
            this.InnerEnhancedTextbox._AllowNegative = true;
            this.InnerEnhancedTextbox._BackColorError = System.Drawing.Color.OrangeRed;
            this.InnerEnhancedTextbox._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.InnerEnhancedTextbox._BackColorNoError = System.Drawing.Color.White;
            this.InnerEnhancedTextbox._BinaryDigits = -1;
            this.InnerEnhancedTextbox._BinarySpaceCharDividerPosition = 8;
            this.InnerEnhancedTextbox._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.InnerEnhancedTextbox._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.INTEGER;
            this.InnerEnhancedTextbox._MaxValue = 255D;
            this.InnerEnhancedTextbox._MinValue = 0D;
            this.InnerEnhancedTextbox._NumericPrecision = 0;
            this.InnerEnhancedTextbox._RoundValue = 0;
            this.InnerEnhancedTextbox._TimeSpanWrongKeyError = 250;
            this.InnerEnhancedTextbox._UseNumberFormatGroupSeparator = true;
            this.InnerEnhancedTextbox.BackColor = System.Drawing.Color.White;
            this.InnerEnhancedTextbox.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.InnerEnhancedTextbox.Location = new System.Drawing.Point(0, 56);
            this.InnerEnhancedTextbox.Margin = new System.Windows.Forms.Padding(0);
            this.InnerEnhancedTextbox.Name = "InnerEnhancedTextbox";
            this.InnerEnhancedTextbox.ShowLeadingZeroesForHex = false;
            this.InnerEnhancedTextbox.Size = new System.Drawing.Size(106, 20);
            this.InnerEnhancedTextbox.TabIndex = 0;
            this.InnerEnhancedTextbox.Text = "0";
            this.InnerEnhancedTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;

            // 
            // FrmMain
            // 
            this.AllowDrop = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.AliceBlue;
            this.ClientSize = new System.Drawing.Size(1079, 961);
            this.Controls.Add(this.MainToolStrip);
            this.Controls.Add(this.scMainSplitContainer);
            this.Controls.Add(this.pnlToolBarPanel);
            this.Controls.Add(this.mnuMainMenuStrip);
            this.Controls.Add(this.sbStatusBar);
            this.DoubleBuffered = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MainMenuStrip = this.mnuMainMenuStrip;
            this.MaximizeBox = false;
            this.MaximumSize = new System.Drawing.Size(1095, 1000);
            this.MinimumSize = new System.Drawing.Size(1095, 1000);
            this.Name = "FrmMain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = C_APPTITLE;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmMain_FormClosing);
            this.Load += new System.EventHandler(this.FrmMain_Load);
            this.Shown += new System.EventHandler(this.FrmMain_Shown);
            this.DragDrop += new System.Windows.Forms.DragEventHandler(this.FrmMain_DragDrop);
            this.DragEnter += new System.Windows.Forms.DragEventHandler(this.FrmMain_DragEnter);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FrmMain_KeyDown);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.FrmMain_KeyUp);
            this.Resize += new System.EventHandler(this.FrmMain_Resize);
            this.sbStatusBar.ResumeLayout(false);
            this.sbStatusBar.PerformLayout();
            this.mnuMainMenuStrip.ResumeLayout(false);
            this.mnuMainMenuStrip.PerformLayout();
            this.MainToolStrip.ResumeLayout(false);
            this.MainToolStrip.PerformLayout();
            this.scMainSplitContainer.Panel1.ResumeLayout(false);
            this.scMainSplitContainer.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.scMainSplitContainer)).EndInit();
            this.scMainSplitContainer.ResumeLayout(false);
            this.pnlView.ResumeLayout(false);
            this.pnlDisplay.ResumeLayout(false);
            this.pnlDisplay.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbDisplay)).EndInit();
            this.gbPanel.ResumeLayout(false);
            this.gbTypeSelector.ResumeLayout(false);
            this.gbTypeSelector.PerformLayout();
            this.pnlControl.ResumeLayout(false);
            this.scBottomSplitContainer.Panel1.ResumeLayout(false);
            this.scBottomSplitContainer.Panel1.PerformLayout();
            this.scBottomSplitContainer.Panel2.ResumeLayout(false);
            this.scBottomSplitContainer.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.scBottomSplitContainer)).EndInit();
            this.scBottomSplitContainer.ResumeLayout(false);
            this.etcParameter.ResumeLayout(false);
            this.tbTouch.ResumeLayout(false);
            this.tbTouch.PerformLayout();
            this.gbKeyLock.ResumeLayout(false);
            this.gbKeyLock.PerformLayout();
            this.gbImmunityParameter.ResumeLayout(false);
            this.gbImmunityParameter.PerformLayout();
            this.tbTouchUI.ResumeLayout(false);
            this.etcTouchLINParameter.ResumeLayout(false);
            this.tbGeneralParameter.ResumeLayout(false);
            this.gbKeylock_TOUCHUI.ResumeLayout(false);
            this.gbKeylock_TOUCHUI.PerformLayout();
            this.gbLINNoiseThreshold.ResumeLayout(false);
            this.gbLINNoiseThreshold.PerformLayout();
            this.gbLINLEDIntensity.ResumeLayout(false);
            this.gbLINLEDIntensity.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.gbLINActivityTimeOut.ResumeLayout(false);
            this.gbLINActivityTimeOut.PerformLayout();
            this.tbCapsense.ResumeLayout(false);
            this.tbGestureArea.ResumeLayout(false);
            this.tbGestureArea.PerformLayout();
            this.gbGestureAreaListViewView.ResumeLayout(false);
            this.gbGestureAreaListViewView.PerformLayout();
            this.tbCorrectionFactWidget0.ResumeLayout(false);
            this.tbCorrectionFactWidget0.PerformLayout();
            this.gbCorrectionFactorWidget0.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.tbCorrectionFactWidget1.ResumeLayout(false);
            this.tbCorrectionFactWidget1.PerformLayout();
            this.gbCorrectionFactorWidget1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            this.gbListViewView.ResumeLayout(false);
            this.gbListViewView.PerformLayout();
            this.gbNewButton.ResumeLayout(false);
            this.gbNewButton.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbLD)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbHSTouch2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbHSTouch1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
