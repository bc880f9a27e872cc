using System.Windows.Forms;
using System.Drawing;
using GarroVik;
using GarroVik.UserControls.EnhancedDrawingArea;
using System.Reflection;

namespace GarroVik.HSTouchTool
{
    public partial class FrmMain : GarroVik.UserControls.clsDPIAwarenessForm, GarroVik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea.IForm
    {
        /// <summary>
        /// Red "Min:" labels are fixed text; keep them matching each field's _MinValue.
        /// </summary>
        private void InitializeComponentPart4()
        {
            this.etbKeyboardTimeoutLongClick._TimeSpanWrongKeyError = 250;
            this.etbKeyboardTimeoutLongClick._UseNumberFormatGroupSeparator = true;
            this.etbKeyboardTimeoutLongClick.BackColor = System.Drawing.Color.White;
            this.etbKeyboardTimeoutLongClick.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbKeyboardTimeoutLongClick.Location = new System.Drawing.Point(121, 42);
            this.etbKeyboardTimeoutLongClick.Name = "etbKeyboardTimeoutLongClick";
            this.etbKeyboardTimeoutLongClick.ShowLeadingZeroesForHex = false;
            this.etbKeyboardTimeoutLongClick.Size = new System.Drawing.Size(100, 20);
            this.etbKeyboardTimeoutLongClick.TabIndex = 68;
            this.etbKeyboardTimeoutLongClick.Text = "0";
            this.etbKeyboardTimeoutLongClick.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbVirtualSKeyTimeout
            // 
            this.etbVirtualSKeyTimeout._AllowNegative = false;
            this.etbVirtualSKeyTimeout._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbVirtualSKeyTimeout._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbVirtualSKeyTimeout._BackColorNoError = System.Drawing.Color.White;
            this.etbVirtualSKeyTimeout._BinaryDigits = -1;
            this.etbVirtualSKeyTimeout._BinarySpaceCharDividerPosition = 8;
            this.etbVirtualSKeyTimeout._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbVirtualSKeyTimeout._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbVirtualSKeyTimeout._MaxValue = 65535D;
            this.etbVirtualSKeyTimeout._MinValue = 0D;
            this.etbVirtualSKeyTimeout._NumericPrecision = 0;
            this.etbVirtualSKeyTimeout._RoundValue = 0;
            this.etbVirtualSKeyTimeout._TimeSpanWrongKeyError = 250;
            this.etbVirtualSKeyTimeout._UseNumberFormatGroupSeparator = true;
            this.etbVirtualSKeyTimeout.BackColor = System.Drawing.Color.White;
            this.etbVirtualSKeyTimeout.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbVirtualSKeyTimeout.Location = new System.Drawing.Point(462, 42);
            this.etbVirtualSKeyTimeout.Name = "etbVirtualSKeyTimeout";
            this.etbVirtualSKeyTimeout.ShowLeadingZeroesForHex = false;
            this.etbVirtualSKeyTimeout.Size = new System.Drawing.Size(100, 20);
            this.etbVirtualSKeyTimeout.TabIndex = 71;
            this.etbVirtualSKeyTimeout.Text = "0";
            this.etbVirtualSKeyTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbKeyboardTimeoutMultiClick
            // 
            this.etbKeyboardTimeoutMultiClick._AllowNegative = false;
            this.etbKeyboardTimeoutMultiClick._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbKeyboardTimeoutMultiClick._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbKeyboardTimeoutMultiClick._BackColorNoError = System.Drawing.Color.White;
            this.etbKeyboardTimeoutMultiClick._BinaryDigits = -1;
            this.etbKeyboardTimeoutMultiClick._BinarySpaceCharDividerPosition = 8;
            this.etbKeyboardTimeoutMultiClick._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbKeyboardTimeoutMultiClick._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbKeyboardTimeoutMultiClick._MaxValue = 65535D;
            this.etbKeyboardTimeoutMultiClick._MinValue = 0D;
            this.etbKeyboardTimeoutMultiClick._NumericPrecision = 0;
            this.etbKeyboardTimeoutMultiClick._RoundValue = 0;
            this.etbKeyboardTimeoutMultiClick._TimeSpanWrongKeyError = 250;
            this.etbKeyboardTimeoutMultiClick._UseNumberFormatGroupSeparator = true;
            this.etbKeyboardTimeoutMultiClick.BackColor = System.Drawing.Color.White;
            this.etbKeyboardTimeoutMultiClick.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbKeyboardTimeoutMultiClick.Location = new System.Drawing.Point(7, 42);
            this.etbKeyboardTimeoutMultiClick.Name = "etbKeyboardTimeoutMultiClick";
            this.etbKeyboardTimeoutMultiClick.ShowLeadingZeroesForHex = false;
            this.etbKeyboardTimeoutMultiClick.Size = new System.Drawing.Size(100, 20);
            this.etbKeyboardTimeoutMultiClick.TabIndex = 67;
            this.etbKeyboardTimeoutMultiClick.Text = "0";
            this.etbKeyboardTimeoutMultiClick.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblVirtualSKeyTimeout
            // 
            this.lblVirtualSKeyTimeout.AutoSize = true;
            this.lblVirtualSKeyTimeout.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblVirtualSKeyTimeout.Location = new System.Drawing.Point(462, 22);
            this.lblVirtualSKeyTimeout.Name = "lblVirtualSKeyTimeout";
            this.lblVirtualSKeyTimeout.Size = new System.Drawing.Size(105, 13);
            this.lblVirtualSKeyTimeout.TabIndex = 69;
            this.lblVirtualSKeyTimeout.Text = "Virtual SKey Timeout";
            // 
            // lblKeyboardTimeoutMultiClick
            // 
            this.lblKeyboardTimeoutMultiClick.AutoSize = true;
            this.lblKeyboardTimeoutMultiClick.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblKeyboardTimeoutMultiClick.Location = new System.Drawing.Point(7, 22);
            this.lblKeyboardTimeoutMultiClick.Name = "lblKeyboardTimeoutMultiClick";
            this.lblKeyboardTimeoutMultiClick.Size = new System.Drawing.Size(52, 13);
            this.lblKeyboardTimeoutMultiClick.TabIndex = 57;
            this.lblKeyboardTimeoutMultiClick.Text = "MultiClick";
            // 
            // lblVirtualEnduranceKeyTimeout
            // 
            this.lblVirtualEnduranceKeyTimeout.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblVirtualEnduranceKeyTimeout.Location = new System.Drawing.Point(578, 14);
            this.lblVirtualEnduranceKeyTimeout.Name = "lblVirtualEnduranceKeyTimeout";
            this.lblVirtualEnduranceKeyTimeout.Size = new System.Drawing.Size(110, 27);
            this.lblVirtualEnduranceKeyTimeout.TabIndex = 70;
            this.lblVirtualEnduranceKeyTimeout.Text = "Virtual EnduranceKey Timeout";
            // 
            // lblKeyboardTimeoutLongClick
            // 
            this.lblKeyboardTimeoutLongClick.AutoSize = true;
            this.lblKeyboardTimeoutLongClick.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblKeyboardTimeoutLongClick.Location = new System.Drawing.Point(121, 22);
            this.lblKeyboardTimeoutLongClick.Name = "lblKeyboardTimeoutLongClick";
            this.lblKeyboardTimeoutLongClick.Size = new System.Drawing.Size(54, 13);
            this.lblKeyboardTimeoutLongClick.TabIndex = 58;
            this.lblKeyboardTimeoutLongClick.Text = "LongClick";
            // 
            // lblKeyboardTimeoutTouchHovering
            // 
            this.lblKeyboardTimeoutTouchHovering.AutoSize = true;
            this.lblKeyboardTimeoutTouchHovering.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblKeyboardTimeoutTouchHovering.Location = new System.Drawing.Point(237, 22);
            this.lblKeyboardTimeoutTouchHovering.Name = "lblKeyboardTimeoutTouchHovering";
            this.lblKeyboardTimeoutTouchHovering.Size = new System.Drawing.Size(84, 13);
            this.lblKeyboardTimeoutTouchHovering.TabIndex = 59;
            this.lblKeyboardTimeoutTouchHovering.Text = "Touch Hovering";
            // 
            // lblKeyboardTimeoutMicroswitchTouchAllowed
            // 
            this.lblKeyboardTimeoutMicroswitchTouchAllowed.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblKeyboardTimeoutMicroswitchTouchAllowed.Location = new System.Drawing.Point(349, 14);
            this.lblKeyboardTimeoutMicroswitchTouchAllowed.Name = "lblKeyboardTimeoutMicroswitchTouchAllowed";
            this.lblKeyboardTimeoutMicroswitchTouchAllowed.Size = new System.Drawing.Size(90, 29);
            this.lblKeyboardTimeoutMicroswitchTouchAllowed.TabIndex = 60;
            this.lblKeyboardTimeoutMicroswitchTouchAllowed.Text = "Microswitch Touch Allowed";
            // 
            // gbLINActivityTimeOut
            // 
            this.gbLINActivityTimeOut.Controls.Add(this.label3);
            this.gbLINActivityTimeOut.Controls.Add(this.label2);
            this.gbLINActivityTimeOut.Controls.Add(this.label1);
            this.gbLINActivityTimeOut.Controls.Add(this.lblActivityTimeoutBOOT);
            this.gbLINActivityTimeOut.Controls.Add(this.etbActivityTimeoutBOOT);
            this.gbLINActivityTimeOut.Controls.Add(this.etbActivityTimeoutSHOWING_UI);
            this.gbLINActivityTimeOut.Controls.Add(this.etbActivityTimeoutCAPSENSE);
            this.gbLINActivityTimeOut.Controls.Add(this.etbActivityTimeoutAWAKEN_UART);
            this.gbLINActivityTimeOut.Controls.Add(this.etbActivityTimeoutAWAKEN_LIN);
            this.gbLINActivityTimeOut.Controls.Add(this.etbActivityTimeoutUART_LIN_COMM);
            this.gbLINActivityTimeOut.Controls.Add(this.etbActivityTimeoutKEYPRESSED);
            this.gbLINActivityTimeOut.Controls.Add(this.lblActivityTimeoutCAPSENSE);
            this.gbLINActivityTimeOut.Controls.Add(this.lblActivityTimeoutSHOWING_UI);
            this.gbLINActivityTimeOut.Controls.Add(this.lblActivityTimeoutKEYPRESSED);
            this.gbLINActivityTimeOut.Controls.Add(this.lblActivityTimeoutUART_LIN_COMM);
            this.gbLINActivityTimeOut.Controls.Add(this.lblActivityTimeoutAWAKEN_LIN);
            this.gbLINActivityTimeOut.Controls.Add(this.lblActivityTimeoutAWAKEN_UART);
            this.gbLINActivityTimeOut.Location = new System.Drawing.Point(6, 3);
            this.gbLINActivityTimeOut.Name = "gbLINActivityTimeOut";
            this.gbLINActivityTimeOut.Size = new System.Drawing.Size(800, 74);
            this.gbLINActivityTimeOut.TabIndex = 61;
            this.gbLINActivityTimeOut.TabStop = false;
            this.gbLINActivityTimeOut.Text = "Activity Timeout";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.ForeColor = System.Drawing.Color.Red;
            this.label3.Location = new System.Drawing.Point(518, 26);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(48, 13);
            this.label3.TabIndex = 75;
            this.label3.Text = "Min: 650";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.ForeColor = System.Drawing.Color.Red;
            this.label2.Location = new System.Drawing.Point(290, 26);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(48, 13);
            this.label2.TabIndex = 74;
            this.label2.Text = "Min: 100";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.ForeColor = System.Drawing.Color.Red;
            this.label1.Location = new System.Drawing.Point(406, 26);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(48, 13);
            this.label1.TabIndex = 73;
            this.label1.Text = "Min: 650";
            // 
            // lblActivityTimeoutBOOT
            // 
            this.lblActivityTimeoutBOOT.AutoSize = true;
            this.lblActivityTimeoutBOOT.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblActivityTimeoutBOOT.Location = new System.Drawing.Point(7, 22);
            this.lblActivityTimeoutBOOT.Name = "lblActivityTimeoutBOOT";
            this.lblActivityTimeoutBOOT.Size = new System.Drawing.Size(37, 13);
            this.lblActivityTimeoutBOOT.TabIndex = 72;
            this.lblActivityTimeoutBOOT.Text = "BOOT";
            // 
            // etbActivityTimeoutBOOT
            // 
            this.etbActivityTimeoutBOOT._AllowNegative = false;
            this.etbActivityTimeoutBOOT._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbActivityTimeoutBOOT._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbActivityTimeoutBOOT._BackColorNoError = System.Drawing.Color.White;
            this.etbActivityTimeoutBOOT._BinaryDigits = -1;
            this.etbActivityTimeoutBOOT._BinarySpaceCharDividerPosition = 8;
            this.etbActivityTimeoutBOOT._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbActivityTimeoutBOOT._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbActivityTimeoutBOOT._MaxValue = 65535D;
            this.etbActivityTimeoutBOOT._MinValue = 0D;
            this.etbActivityTimeoutBOOT._NumericPrecision = 0;
            this.etbActivityTimeoutBOOT._RoundValue = 0;
            this.etbActivityTimeoutBOOT._TimeSpanWrongKeyError = 250;
            this.etbActivityTimeoutBOOT._UseNumberFormatGroupSeparator = true;
            this.etbActivityTimeoutBOOT.BackColor = System.Drawing.Color.White;
            this.etbActivityTimeoutBOOT.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbActivityTimeoutBOOT.Location = new System.Drawing.Point(7, 42);
            this.etbActivityTimeoutBOOT.Name = "etbActivityTimeoutBOOT";
            this.etbActivityTimeoutBOOT.ShowLeadingZeroesForHex = false;
            this.etbActivityTimeoutBOOT.Size = new System.Drawing.Size(100, 20);
            this.etbActivityTimeoutBOOT.TabIndex = 60;
            this.etbActivityTimeoutBOOT.Text = "0";
            this.etbActivityTimeoutBOOT.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbActivityTimeoutSHOWING_UI
            // 
            this.etbActivityTimeoutSHOWING_UI._AllowNegative = false;
            this.etbActivityTimeoutSHOWING_UI._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbActivityTimeoutSHOWING_UI._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbActivityTimeoutSHOWING_UI._BackColorNoError = System.Drawing.Color.White;
            this.etbActivityTimeoutSHOWING_UI._BinaryDigits = -1;
            this.etbActivityTimeoutSHOWING_UI._BinarySpaceCharDividerPosition = 8;
            this.etbActivityTimeoutSHOWING_UI._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbActivityTimeoutSHOWING_UI._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbActivityTimeoutSHOWING_UI._MaxValue = 65535D;
            this.etbActivityTimeoutSHOWING_UI._MinValue = 0D;
            this.etbActivityTimeoutSHOWING_UI._NumericPrecision = 0;
            this.etbActivityTimeoutSHOWING_UI._RoundValue = 0;
            this.etbActivityTimeoutSHOWING_UI._TimeSpanWrongKeyError = 250;
            this.etbActivityTimeoutSHOWING_UI._UseNumberFormatGroupSeparator = true;
            this.etbActivityTimeoutSHOWING_UI.BackColor = System.Drawing.Color.White;
            this.etbActivityTimeoutSHOWING_UI.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbActivityTimeoutSHOWING_UI.Location = new System.Drawing.Point(694, 42);
            this.etbActivityTimeoutSHOWING_UI.Name = "etbActivityTimeoutSHOWING_UI";
            this.etbActivityTimeoutSHOWING_UI.ShowLeadingZeroesForHex = false;
            this.etbActivityTimeoutSHOWING_UI.Size = new System.Drawing.Size(100, 20);
            this.etbActivityTimeoutSHOWING_UI.TabIndex = 66;
            this.etbActivityTimeoutSHOWING_UI.Text = "0";
            this.etbActivityTimeoutSHOWING_UI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbActivityTimeoutCAPSENSE
            // 
            this.etbActivityTimeoutCAPSENSE._AllowNegative = false;
            this.etbActivityTimeoutCAPSENSE._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbActivityTimeoutCAPSENSE._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbActivityTimeoutCAPSENSE._BackColorNoError = System.Drawing.Color.White;
            this.etbActivityTimeoutCAPSENSE._BinaryDigits = -1;
            this.etbActivityTimeoutCAPSENSE._BinarySpaceCharDividerPosition = 8;
            this.etbActivityTimeoutCAPSENSE._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbActivityTimeoutCAPSENSE._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbActivityTimeoutCAPSENSE._MaxValue = 65535D;
            this.etbActivityTimeoutCAPSENSE._MinValue = 0D;
            this.etbActivityTimeoutCAPSENSE._NumericPrecision = 0;
            this.etbActivityTimeoutCAPSENSE._RoundValue = 0;
            this.etbActivityTimeoutCAPSENSE._TimeSpanWrongKeyError = 250;
            this.etbActivityTimeoutCAPSENSE._UseNumberFormatGroupSeparator = true;
            this.etbActivityTimeoutCAPSENSE.BackColor = System.Drawing.Color.White;
            this.etbActivityTimeoutCAPSENSE.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbActivityTimeoutCAPSENSE.Location = new System.Drawing.Point(578, 42);
            this.etbActivityTimeoutCAPSENSE.Name = "etbActivityTimeoutCAPSENSE";
            this.etbActivityTimeoutCAPSENSE.ShowLeadingZeroesForHex = false;
            this.etbActivityTimeoutCAPSENSE.Size = new System.Drawing.Size(100, 20);
            this.etbActivityTimeoutCAPSENSE.TabIndex = 65;
            this.etbActivityTimeoutCAPSENSE.Text = "0";
            this.etbActivityTimeoutCAPSENSE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbActivityTimeoutAWAKEN_UART
            // 
            this.etbActivityTimeoutAWAKEN_UART._AllowNegative = false;
            this.etbActivityTimeoutAWAKEN_UART._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbActivityTimeoutAWAKEN_UART._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbActivityTimeoutAWAKEN_UART._BackColorNoError = System.Drawing.Color.White;
            this.etbActivityTimeoutAWAKEN_UART._BinaryDigits = -1;
            this.etbActivityTimeoutAWAKEN_UART._BinarySpaceCharDividerPosition = 8;
            this.etbActivityTimeoutAWAKEN_UART._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbActivityTimeoutAWAKEN_UART._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbActivityTimeoutAWAKEN_UART._MaxValue = 65535D;
            this.etbActivityTimeoutAWAKEN_UART._MinValue = 650D;
            this.etbActivityTimeoutAWAKEN_UART._NumericPrecision = 0;
            this.etbActivityTimeoutAWAKEN_UART._RoundValue = 0;
            this.etbActivityTimeoutAWAKEN_UART._TimeSpanWrongKeyError = 250;
            this.etbActivityTimeoutAWAKEN_UART._UseNumberFormatGroupSeparator = true;
            this.etbActivityTimeoutAWAKEN_UART.BackColor = System.Drawing.Color.White;
            this.etbActivityTimeoutAWAKEN_UART.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbActivityTimeoutAWAKEN_UART.Location = new System.Drawing.Point(465, 42);
            this.etbActivityTimeoutAWAKEN_UART.Name = "etbActivityTimeoutAWAKEN_UART";
            this.etbActivityTimeoutAWAKEN_UART.ShowLeadingZeroesForHex = false;
            this.etbActivityTimeoutAWAKEN_UART.Size = new System.Drawing.Size(100, 20);
            this.etbActivityTimeoutAWAKEN_UART.TabIndex = 64;
            this.etbActivityTimeoutAWAKEN_UART.Text = "650";
            this.etbActivityTimeoutAWAKEN_UART.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbActivityTimeoutAWAKEN_LIN
            // 
            this.etbActivityTimeoutAWAKEN_LIN._AllowNegative = false;
            this.etbActivityTimeoutAWAKEN_LIN._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbActivityTimeoutAWAKEN_LIN._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbActivityTimeoutAWAKEN_LIN._BackColorNoError = System.Drawing.Color.White;
            this.etbActivityTimeoutAWAKEN_LIN._BinaryDigits = -1;
            this.etbActivityTimeoutAWAKEN_LIN._BinarySpaceCharDividerPosition = 8;
            this.etbActivityTimeoutAWAKEN_LIN._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbActivityTimeoutAWAKEN_LIN._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbActivityTimeoutAWAKEN_LIN._MaxValue = 65535D;
            this.etbActivityTimeoutAWAKEN_LIN._MinValue = 650D;
            this.etbActivityTimeoutAWAKEN_LIN._NumericPrecision = 0;
            this.etbActivityTimeoutAWAKEN_LIN._RoundValue = 0;
            this.etbActivityTimeoutAWAKEN_LIN._TimeSpanWrongKeyError = 250;
            this.etbActivityTimeoutAWAKEN_LIN._UseNumberFormatGroupSeparator = true;
            this.etbActivityTimeoutAWAKEN_LIN.BackColor = System.Drawing.Color.White;
            this.etbActivityTimeoutAWAKEN_LIN.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbActivityTimeoutAWAKEN_LIN.Location = new System.Drawing.Point(353, 42);
            this.etbActivityTimeoutAWAKEN_LIN.Name = "etbActivityTimeoutAWAKEN_LIN";
            this.etbActivityTimeoutAWAKEN_LIN.ShowLeadingZeroesForHex = false;
            this.etbActivityTimeoutAWAKEN_LIN.Size = new System.Drawing.Size(100, 20);
            this.etbActivityTimeoutAWAKEN_LIN.TabIndex = 63;
            this.etbActivityTimeoutAWAKEN_LIN.Text = "650";
            this.etbActivityTimeoutAWAKEN_LIN.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbActivityTimeoutUART_LIN_COMM
            // 
            this.etbActivityTimeoutUART_LIN_COMM._AllowNegative = false;
            this.etbActivityTimeoutUART_LIN_COMM._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbActivityTimeoutUART_LIN_COMM._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbActivityTimeoutUART_LIN_COMM._BackColorNoError = System.Drawing.Color.White;
            this.etbActivityTimeoutUART_LIN_COMM._BinaryDigits = -1;
            this.etbActivityTimeoutUART_LIN_COMM._BinarySpaceCharDividerPosition = 8;
            this.etbActivityTimeoutUART_LIN_COMM._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbActivityTimeoutUART_LIN_COMM._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbActivityTimeoutUART_LIN_COMM._MaxValue = 65535D;
            this.etbActivityTimeoutUART_LIN_COMM._MinValue = 100D;
            this.etbActivityTimeoutUART_LIN_COMM._NumericPrecision = 0;
            this.etbActivityTimeoutUART_LIN_COMM._RoundValue = 0;
            this.etbActivityTimeoutUART_LIN_COMM._TimeSpanWrongKeyError = 250;
            this.etbActivityTimeoutUART_LIN_COMM._UseNumberFormatGroupSeparator = true;
            this.etbActivityTimeoutUART_LIN_COMM.BackColor = System.Drawing.Color.White;
            this.etbActivityTimeoutUART_LIN_COMM.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbActivityTimeoutUART_LIN_COMM.Location = new System.Drawing.Point(237, 42);
            this.etbActivityTimeoutUART_LIN_COMM.Name = "etbActivityTimeoutUART_LIN_COMM";
            this.etbActivityTimeoutUART_LIN_COMM.ShowLeadingZeroesForHex = false;
            this.etbActivityTimeoutUART_LIN_COMM.Size = new System.Drawing.Size(100, 20);
            this.etbActivityTimeoutUART_LIN_COMM.TabIndex = 62;
            this.etbActivityTimeoutUART_LIN_COMM.Text = "100";
            this.etbActivityTimeoutUART_LIN_COMM.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbActivityTimeoutKEYPRESSED
            // 
            this.etbActivityTimeoutKEYPRESSED._AllowNegative = false;
            this.etbActivityTimeoutKEYPRESSED._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbActivityTimeoutKEYPRESSED._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbActivityTimeoutKEYPRESSED._BackColorNoError = System.Drawing.Color.White;
            this.etbActivityTimeoutKEYPRESSED._BinaryDigits = -1;
            this.etbActivityTimeoutKEYPRESSED._BinarySpaceCharDividerPosition = 8;
            this.etbActivityTimeoutKEYPRESSED._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbActivityTimeoutKEYPRESSED._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.USHORT;
            this.etbActivityTimeoutKEYPRESSED._MaxValue = 65535D;
            this.etbActivityTimeoutKEYPRESSED._MinValue = 0D;
            this.etbActivityTimeoutKEYPRESSED._NumericPrecision = 0;
            this.etbActivityTimeoutKEYPRESSED._RoundValue = 0;
            this.etbActivityTimeoutKEYPRESSED._TimeSpanWrongKeyError = 250;
            this.etbActivityTimeoutKEYPRESSED._UseNumberFormatGroupSeparator = true;
            this.etbActivityTimeoutKEYPRESSED.BackColor = System.Drawing.Color.White;
            this.etbActivityTimeoutKEYPRESSED.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbActivityTimeoutKEYPRESSED.Location = new System.Drawing.Point(123, 42);
            this.etbActivityTimeoutKEYPRESSED.Name = "etbActivityTimeoutKEYPRESSED";
            this.etbActivityTimeoutKEYPRESSED.ShowLeadingZeroesForHex = false;
            this.etbActivityTimeoutKEYPRESSED.Size = new System.Drawing.Size(100, 20);
            this.etbActivityTimeoutKEYPRESSED.TabIndex = 61;
            this.etbActivityTimeoutKEYPRESSED.Text = "0";
            this.etbActivityTimeoutKEYPRESSED.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblActivityTimeoutCAPSENSE
            // 
            this.lblActivityTimeoutCAPSENSE.AutoSize = true;
            this.lblActivityTimeoutCAPSENSE.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblActivityTimeoutCAPSENSE.Location = new System.Drawing.Point(578, 22);
            this.lblActivityTimeoutCAPSENSE.Name = "lblActivityTimeoutCAPSENSE";
            this.lblActivityTimeoutCAPSENSE.Size = new System.Drawing.Size(64, 13);
            this.lblActivityTimeoutCAPSENSE.TabIndex = 63;
            this.lblActivityTimeoutCAPSENSE.Text = "CAPSENSE";
            // 
            // lblActivityTimeoutSHOWING_UI
            // 
            this.lblActivityTimeoutSHOWING_UI.AutoSize = true;
            this.lblActivityTimeoutSHOWING_UI.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblActivityTimeoutSHOWING_UI.Location = new System.Drawing.Point(694, 22);
            this.lblActivityTimeoutSHOWING_UI.Name = "lblActivityTimeoutSHOWING_UI";
            this.lblActivityTimeoutSHOWING_UI.Size = new System.Drawing.Size(77, 13);
            this.lblActivityTimeoutSHOWING_UI.TabIndex = 64;
            this.lblActivityTimeoutSHOWING_UI.Text = "SHOWING_UI";
            // 
            // lblActivityTimeoutKEYPRESSED
            // 
            this.lblActivityTimeoutKEYPRESSED.AutoSize = true;
            this.lblActivityTimeoutKEYPRESSED.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblActivityTimeoutKEYPRESSED.Location = new System.Drawing.Point(123, 22);
            this.lblActivityTimeoutKEYPRESSED.Name = "lblActivityTimeoutKEYPRESSED";
            this.lblActivityTimeoutKEYPRESSED.Size = new System.Drawing.Size(79, 13);
            this.lblActivityTimeoutKEYPRESSED.TabIndex = 57;
            this.lblActivityTimeoutKEYPRESSED.Text = "KEYPRESSED";
            // 
            // lblActivityTimeoutUART_LIN_COMM
            // 
            this.lblActivityTimeoutUART_LIN_COMM.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblActivityTimeoutUART_LIN_COMM.Location = new System.Drawing.Point(238, 10);
            this.lblActivityTimeoutUART_LIN_COMM.Name = "lblActivityTimeoutUART_LIN_COMM";
            this.lblActivityTimeoutUART_LIN_COMM.Size = new System.Drawing.Size(61, 29);
            this.lblActivityTimeoutUART_LIN_COMM.TabIndex = 58;
            this.lblActivityTimeoutUART_LIN_COMM.Text = "UART_LIN_COMM";
            // 
            // lblActivityTimeoutAWAKEN_LIN
            // 
            this.lblActivityTimeoutAWAKEN_LIN.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblActivityTimeoutAWAKEN_LIN.Location = new System.Drawing.Point(350, 10);
            this.lblActivityTimeoutAWAKEN_LIN.Name = "lblActivityTimeoutAWAKEN_LIN";
            this.lblActivityTimeoutAWAKEN_LIN.Size = new System.Drawing.Size(60, 29);
            this.lblActivityTimeoutAWAKEN_LIN.TabIndex = 59;
            this.lblActivityTimeoutAWAKEN_LIN.Text = "AWAKEN_LIN";
            // 
            // lblActivityTimeoutAWAKEN_UART
            // 
            this.lblActivityTimeoutAWAKEN_UART.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblActivityTimeoutAWAKEN_UART.Location = new System.Drawing.Point(462, 10);
            this.lblActivityTimeoutAWAKEN_UART.Name = "lblActivityTimeoutAWAKEN_UART";
            this.lblActivityTimeoutAWAKEN_UART.Size = new System.Drawing.Size(59, 29);
            this.lblActivityTimeoutAWAKEN_UART.TabIndex = 60;
            this.lblActivityTimeoutAWAKEN_UART.Text = "AWAKEN_UART";
            // 
            // tbCapsense
            // 
            this.tbCapsense.BackColor = System.Drawing.Color.AliceBlue;
            this.tbCapsense.Controls.Add(this.etbStrategyWhenNoiseAboveThreshold);
            this.tbCapsense.Controls.Add(this.lblStrategyWhenNoiseAboveThreshold);
            this.tbCapsense.Controls.Add(this.etbDriveEvenIfAdditionalTolerance);
            this.tbCapsense.Controls.Add(this.etbNoiseLevelThreshold);
            this.tbCapsense.Controls.Add(this.etbLockCollectingDurationCycle);
            this.tbCapsense.Controls.Add(this.etbLockStartCollectingCycle);
            this.tbCapsense.Controls.Add(this.etbDriveEvenIfMissingTolerance);
            this.tbCapsense.Controls.Add(this.etbMinReportMaskCnt);
            this.tbCapsense.Controls.Add(this.lblDriveEvenIfMissingTolerance);
            this.tbCapsense.Controls.Add(this.lblMinReportMaskCnt);
            this.tbCapsense.Controls.Add(this.lblNoiseLevelThreshold);
            this.tbCapsense.Controls.Add(this.lblLockStartCollectingCycle);
            this.tbCapsense.Controls.Add(this.lblLockCollectingDurationCycle);
            this.tbCapsense.Controls.Add(this.lblDriveEvenIfAdditionalTolerance);
            this.tbCapsense.Controls.Add(this.etbReportHistoryLength);
            this.tbCapsense.Controls.Add(this.lblReportHistoryLength);
            this.tbCapsense.Controls.Add(this.lblAboveThresholdHistoryLength);
            this.tbCapsense.Controls.Add(this.etbMinRealStateBitCnt);
            this.tbCapsense.Controls.Add(this.lblMinRealStateBitCnt);
            this.tbCapsense.Controls.Add(this.etbRealStateHistoryLength);
            this.tbCapsense.Controls.Add(this.etbAboveThresholdHistoryLength);
            this.tbCapsense.Controls.Add(this.etbMinAboveThresholdHystBitCnt);
            this.tbCapsense.Controls.Add(this.lblRealStateHistoryLength);
            this.tbCapsense.Controls.Add(this.etbMinAboveThresholdHistoryBitCnt);
            this.tbCapsense.Controls.Add(this.etbAboveThresholdHystHistoryLength);
            this.tbCapsense.Controls.Add(this.lblMinAboveThresholdHystBitCnt);
            this.tbCapsense.Controls.Add(this.lblMinAboveThresholdHistoryBitCnt);
            this.tbCapsense.Controls.Add(this.lblAboveThresholdHystHistoryLength);
            this.tbCapsense.Controls.Add(this.cbApplyCorrectionOnlyAboveNoiseThreshold);
            this.tbCapsense.Controls.Add(this.cbEmptyAllCapSenseBuffersAfterRelease);
            this.tbCapsense.Controls.Add(this.cbDriveDuringLockSampling);
            this.tbCapsense.Controls.Add(this.cbDriveBeforeLockSampling);
            this.tbCapsense.Controls.Add(this.cbApplyCorrectionFactorWhenHeavyNoise);
            this.tbCapsense.Location = new System.Drawing.Point(4, 25);
            this.tbCapsense.Name = "tbCapsense";
            this.tbCapsense.Size = new System.Drawing.Size(1012, 233);
            this.tbCapsense.TabIndex = 4;
            this.tbCapsense.Text = "Capsense";
            // 
            // etbStrategyWhenNoiseAboveThreshold
            // 
            this.etbStrategyWhenNoiseAboveThreshold._AllowNegative = false;
            this.etbStrategyWhenNoiseAboveThreshold._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbStrategyWhenNoiseAboveThreshold._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbStrategyWhenNoiseAboveThreshold._BackColorNoError = System.Drawing.Color.White;
            this.etbStrategyWhenNoiseAboveThreshold._BinaryDigits = -1;
            this.etbStrategyWhenNoiseAboveThreshold._BinarySpaceCharDividerPosition = 8;
            this.etbStrategyWhenNoiseAboveThreshold._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbStrategyWhenNoiseAboveThreshold._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbStrategyWhenNoiseAboveThreshold._MaxValue = 255D;
            this.etbStrategyWhenNoiseAboveThreshold._MinValue = 0D;
            this.etbStrategyWhenNoiseAboveThreshold._NumericPrecision = 0;
            this.etbStrategyWhenNoiseAboveThreshold._RoundValue = 0;
            this.etbStrategyWhenNoiseAboveThreshold._TimeSpanWrongKeyError = 250;
            this.etbStrategyWhenNoiseAboveThreshold._UseNumberFormatGroupSeparator = true;
            this.etbStrategyWhenNoiseAboveThreshold.BackColor = System.Drawing.Color.White;
            this.etbStrategyWhenNoiseAboveThreshold.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbStrategyWhenNoiseAboveThreshold.Location = new System.Drawing.Point(126, 180);
            this.etbStrategyWhenNoiseAboveThreshold.Name = "etbStrategyWhenNoiseAboveThreshold";
            this.etbStrategyWhenNoiseAboveThreshold.ShowLeadingZeroesForHex = false;
            this.etbStrategyWhenNoiseAboveThreshold.Size = new System.Drawing.Size(100, 20);
            this.etbStrategyWhenNoiseAboveThreshold.TabIndex = 77;
            this.etbStrategyWhenNoiseAboveThreshold.Text = "2";
            this.etbStrategyWhenNoiseAboveThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblStrategyWhenNoiseAboveThreshold
            // 
            this.lblStrategyWhenNoiseAboveThreshold.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblStrategyWhenNoiseAboveThreshold.Location = new System.Drawing.Point(126, 149);
            this.lblStrategyWhenNoiseAboveThreshold.Name = "lblStrategyWhenNoiseAboveThreshold";
            this.lblStrategyWhenNoiseAboveThreshold.Size = new System.Drawing.Size(110, 26);
            this.lblStrategyWhenNoiseAboveThreshold.TabIndex = 84;
            this.lblStrategyWhenNoiseAboveThreshold.Text = "Strategy When Noise\r\nAbove Threshold";
            // 
            // etbDriveEvenIfAdditionalTolerance
            // 
            this.etbDriveEvenIfAdditionalTolerance._AllowNegative = false;
            this.etbDriveEvenIfAdditionalTolerance._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbDriveEvenIfAdditionalTolerance._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbDriveEvenIfAdditionalTolerance._BackColorNoError = System.Drawing.Color.White;
            this.etbDriveEvenIfAdditionalTolerance._BinaryDigits = -1;
            this.etbDriveEvenIfAdditionalTolerance._BinarySpaceCharDividerPosition = 8;
            this.etbDriveEvenIfAdditionalTolerance._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbDriveEvenIfAdditionalTolerance._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbDriveEvenIfAdditionalTolerance._MaxValue = 255D;
            this.etbDriveEvenIfAdditionalTolerance._MinValue = 0D;
            this.etbDriveEvenIfAdditionalTolerance._NumericPrecision = 0;
            this.etbDriveEvenIfAdditionalTolerance._RoundValue = 0;
            this.etbDriveEvenIfAdditionalTolerance._TimeSpanWrongKeyError = 250;
            this.etbDriveEvenIfAdditionalTolerance._UseNumberFormatGroupSeparator = true;
            this.etbDriveEvenIfAdditionalTolerance.BackColor = System.Drawing.Color.White;
            this.etbDriveEvenIfAdditionalTolerance.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbDriveEvenIfAdditionalTolerance.Location = new System.Drawing.Point(696, 106);
            this.etbDriveEvenIfAdditionalTolerance.Name = "etbDriveEvenIfAdditionalTolerance";
            this.etbDriveEvenIfAdditionalTolerance.ShowLeadingZeroesForHex = false;
            this.etbDriveEvenIfAdditionalTolerance.Size = new System.Drawing.Size(100, 20);
            this.etbDriveEvenIfAdditionalTolerance.TabIndex = 74;
            this.etbDriveEvenIfAdditionalTolerance.Text = "100";
            this.etbDriveEvenIfAdditionalTolerance.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbNoiseLevelThreshold
            // 
            this.etbNoiseLevelThreshold._AllowNegative = false;
            this.etbNoiseLevelThreshold._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbNoiseLevelThreshold._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbNoiseLevelThreshold._BackColorNoError = System.Drawing.Color.White;
            this.etbNoiseLevelThreshold._BinaryDigits = -1;
            this.etbNoiseLevelThreshold._BinarySpaceCharDividerPosition = 8;
            this.etbNoiseLevelThreshold._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbNoiseLevelThreshold._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.UINTEGER;
            this.etbNoiseLevelThreshold._MaxValue = 4294967295D;
            this.etbNoiseLevelThreshold._MinValue = 0D;
            this.etbNoiseLevelThreshold._NumericPrecision = 0;
            this.etbNoiseLevelThreshold._RoundValue = 0;
            this.etbNoiseLevelThreshold._TimeSpanWrongKeyError = 250;
            this.etbNoiseLevelThreshold._UseNumberFormatGroupSeparator = true;
            this.etbNoiseLevelThreshold.BackColor = System.Drawing.Color.White;
            this.etbNoiseLevelThreshold.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbNoiseLevelThreshold.Location = new System.Drawing.Point(14, 180);
            this.etbNoiseLevelThreshold.Name = "etbNoiseLevelThreshold";
            this.etbNoiseLevelThreshold.ShowLeadingZeroesForHex = false;
            this.etbNoiseLevelThreshold.Size = new System.Drawing.Size(100, 20);
            this.etbNoiseLevelThreshold.TabIndex = 76;
            this.etbNoiseLevelThreshold.Text = "0";
            this.etbNoiseLevelThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbLockCollectingDurationCycle
            // 
            this.etbLockCollectingDurationCycle._AllowNegative = false;
            this.etbLockCollectingDurationCycle._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbLockCollectingDurationCycle._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbLockCollectingDurationCycle._BackColorNoError = System.Drawing.Color.White;
            this.etbLockCollectingDurationCycle._BinaryDigits = -1;
            this.etbLockCollectingDurationCycle._BinarySpaceCharDividerPosition = 8;
            this.etbLockCollectingDurationCycle._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbLockCollectingDurationCycle._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbLockCollectingDurationCycle._MaxValue = 255D;
            this.etbLockCollectingDurationCycle._MinValue = 0D;
            this.etbLockCollectingDurationCycle._NumericPrecision = 0;
            this.etbLockCollectingDurationCycle._RoundValue = 0;
            this.etbLockCollectingDurationCycle._TimeSpanWrongKeyError = 250;
            this.etbLockCollectingDurationCycle._UseNumberFormatGroupSeparator = true;
            this.etbLockCollectingDurationCycle.BackColor = System.Drawing.Color.White;
            this.etbLockCollectingDurationCycle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbLockCollectingDurationCycle.Location = new System.Drawing.Point(358, 106);
            this.etbLockCollectingDurationCycle.Name = "etbLockCollectingDurationCycle";
            this.etbLockCollectingDurationCycle.ShowLeadingZeroesForHex = false;
            this.etbLockCollectingDurationCycle.Size = new System.Drawing.Size(100, 20);
            this.etbLockCollectingDurationCycle.TabIndex = 71;
            this.etbLockCollectingDurationCycle.Text = "0";
            this.etbLockCollectingDurationCycle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbLockStartCollectingCycle
            // 
            this.etbLockStartCollectingCycle._AllowNegative = false;
            this.etbLockStartCollectingCycle._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbLockStartCollectingCycle._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbLockStartCollectingCycle._BackColorNoError = System.Drawing.Color.White;
            this.etbLockStartCollectingCycle._BinaryDigits = -1;
            this.etbLockStartCollectingCycle._BinarySpaceCharDividerPosition = 8;
            this.etbLockStartCollectingCycle._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbLockStartCollectingCycle._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbLockStartCollectingCycle._MaxValue = 255D;
            this.etbLockStartCollectingCycle._MinValue = 0D;
            this.etbLockStartCollectingCycle._NumericPrecision = 0;
            this.etbLockStartCollectingCycle._RoundValue = 0;
            this.etbLockStartCollectingCycle._TimeSpanWrongKeyError = 250;
            this.etbLockStartCollectingCycle._UseNumberFormatGroupSeparator = true;
            this.etbLockStartCollectingCycle.BackColor = System.Drawing.Color.White;
            this.etbLockStartCollectingCycle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbLockStartCollectingCycle.Location = new System.Drawing.Point(242, 106);
            this.etbLockStartCollectingCycle.Name = "etbLockStartCollectingCycle";
            this.etbLockStartCollectingCycle.ShowLeadingZeroesForHex = false;
            this.etbLockStartCollectingCycle.Size = new System.Drawing.Size(100, 20);
            this.etbLockStartCollectingCycle.TabIndex = 70;
            this.etbLockStartCollectingCycle.Text = "1";
            this.etbLockStartCollectingCycle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbDriveEvenIfMissingTolerance
            // 
            this.etbDriveEvenIfMissingTolerance._AllowNegative = false;
            this.etbDriveEvenIfMissingTolerance._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbDriveEvenIfMissingTolerance._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbDriveEvenIfMissingTolerance._BackColorNoError = System.Drawing.Color.White;
            this.etbDriveEvenIfMissingTolerance._BinaryDigits = -1;
            this.etbDriveEvenIfMissingTolerance._BinarySpaceCharDividerPosition = 8;
            this.etbDriveEvenIfMissingTolerance._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbDriveEvenIfMissingTolerance._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbDriveEvenIfMissingTolerance._MaxValue = 255D;
            this.etbDriveEvenIfMissingTolerance._MinValue = 0D;
            this.etbDriveEvenIfMissingTolerance._NumericPrecision = 0;
            this.etbDriveEvenIfMissingTolerance._RoundValue = 0;
            this.etbDriveEvenIfMissingTolerance._TimeSpanWrongKeyError = 250;
            this.etbDriveEvenIfMissingTolerance._UseNumberFormatGroupSeparator = true;
            this.etbDriveEvenIfMissingTolerance.BackColor = System.Drawing.Color.White;
            this.etbDriveEvenIfMissingTolerance.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbDriveEvenIfMissingTolerance.Location = new System.Drawing.Point(809, 106);
            this.etbDriveEvenIfMissingTolerance.Name = "etbDriveEvenIfMissingTolerance";
            this.etbDriveEvenIfMissingTolerance.ShowLeadingZeroesForHex = false;
            this.etbDriveEvenIfMissingTolerance.Size = new System.Drawing.Size(100, 20);
            this.etbDriveEvenIfMissingTolerance.TabIndex = 75;
            this.etbDriveEvenIfMissingTolerance.Text = "100";
            this.etbDriveEvenIfMissingTolerance.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // etbMinReportMaskCnt
            // 
            this.etbMinReportMaskCnt._AllowNegative = false;
            this.etbMinReportMaskCnt._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbMinReportMaskCnt._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbMinReportMaskCnt._BackColorNoError = System.Drawing.Color.White;
            this.etbMinReportMaskCnt._BinaryDigits = -1;
            this.etbMinReportMaskCnt._BinarySpaceCharDividerPosition = 8;
            this.etbMinReportMaskCnt._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbMinReportMaskCnt._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbMinReportMaskCnt._MaxValue = 255D;
            this.etbMinReportMaskCnt._MinValue = 0D;
            this.etbMinReportMaskCnt._NumericPrecision = 0;
            this.etbMinReportMaskCnt._RoundValue = 0;
            this.etbMinReportMaskCnt._TimeSpanWrongKeyError = 250;
            this.etbMinReportMaskCnt._UseNumberFormatGroupSeparator = true;
            this.etbMinReportMaskCnt.BackColor = System.Drawing.Color.White;
            this.etbMinReportMaskCnt.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbMinReportMaskCnt.Location = new System.Drawing.Point(809, 38);
            this.etbMinReportMaskCnt.Name = "etbMinReportMaskCnt";
            this.etbMinReportMaskCnt.ShowLeadingZeroesForHex = false;
            this.etbMinReportMaskCnt.Size = new System.Drawing.Size(100, 20);
            this.etbMinReportMaskCnt.TabIndex = 67;
            this.etbMinReportMaskCnt.Text = "1";
            this.etbMinReportMaskCnt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblDriveEvenIfMissingTolerance
            // 
            this.lblDriveEvenIfMissingTolerance.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDriveEvenIfMissingTolerance.Location = new System.Drawing.Point(809, 75);
            this.lblDriveEvenIfMissingTolerance.Name = "lblDriveEvenIfMissingTolerance";
            this.lblDriveEvenIfMissingTolerance.Size = new System.Drawing.Size(110, 26);
            this.lblDriveEvenIfMissingTolerance.TabIndex = 80;
            this.lblDriveEvenIfMissingTolerance.Text = "Drive Even\r\nIf Missing Tolerance";
            // 
            // lblMinReportMaskCnt
            // 
            this.lblMinReportMaskCnt.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMinReportMaskCnt.Location = new System.Drawing.Point(809, 8);
            this.lblMinReportMaskCnt.Name = "lblMinReportMaskCnt";
            this.lblMinReportMaskCnt.Size = new System.Drawing.Size(78, 26);
            this.lblMinReportMaskCnt.TabIndex = 73;
            this.lblMinReportMaskCnt.Text = "Min Report\r\nMask Cnt";
            // 
            // lblNoiseLevelThreshold
            // 
            this.lblNoiseLevelThreshold.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblNoiseLevelThreshold.Location = new System.Drawing.Point(14, 149);
            this.lblNoiseLevelThreshold.Name = "lblNoiseLevelThreshold";
            this.lblNoiseLevelThreshold.Size = new System.Drawing.Size(112, 26);
            this.lblNoiseLevelThreshold.TabIndex = 82;
            this.lblNoiseLevelThreshold.Text = "Noise Level Threshold";
            // 
            // lblLockStartCollectingCycle
            // 
            this.lblLockStartCollectingCycle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLockStartCollectingCycle.Location = new System.Drawing.Point(242, 75);
            this.lblLockStartCollectingCycle.Name = "lblLockStartCollectingCycle";
            this.lblLockStartCollectingCycle.Size = new System.Drawing.Size(97, 26);
            this.lblLockStartCollectingCycle.TabIndex = 74;
            this.lblLockStartCollectingCycle.Text = "Lock Start\r\nCollecting Cycle";
            // 
            // lblLockCollectingDurationCycle
            // 
            this.lblLockCollectingDurationCycle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLockCollectingDurationCycle.Location = new System.Drawing.Point(359, 75);
            this.lblLockCollectingDurationCycle.Name = "lblLockCollectingDurationCycle";
            this.lblLockCollectingDurationCycle.Size = new System.Drawing.Size(84, 26);
            this.lblLockCollectingDurationCycle.TabIndex = 75;
            this.lblLockCollectingDurationCycle.Text = "Lock Collecting\r\nDuration Cycle";
            // 
            // lblDriveEvenIfAdditionalTolerance
            // 
            this.lblDriveEvenIfAdditionalTolerance.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDriveEvenIfAdditionalTolerance.Location = new System.Drawing.Point(696, 75);
            this.lblDriveEvenIfAdditionalTolerance.Name = "lblDriveEvenIfAdditionalTolerance";
            this.lblDriveEvenIfAdditionalTolerance.Size = new System.Drawing.Size(107, 26);
            this.lblDriveEvenIfAdditionalTolerance.TabIndex = 76;
            this.lblDriveEvenIfAdditionalTolerance.Text = "Drive Even If\r\nAdditional Tolerance";
            // 
            // etbReportHistoryLength
            // 
            this.etbReportHistoryLength._AllowNegative = false;
            this.etbReportHistoryLength._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbReportHistoryLength._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbReportHistoryLength._BackColorNoError = System.Drawing.Color.White;
            this.etbReportHistoryLength._BinaryDigits = -1;
            this.etbReportHistoryLength._BinarySpaceCharDividerPosition = 8;
            this.etbReportHistoryLength._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbReportHistoryLength._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbReportHistoryLength._MaxValue = 255D;
            this.etbReportHistoryLength._MinValue = 0D;
            this.etbReportHistoryLength._NumericPrecision = 0;
            this.etbReportHistoryLength._RoundValue = 0;
            this.etbReportHistoryLength._TimeSpanWrongKeyError = 250;
            this.etbReportHistoryLength._UseNumberFormatGroupSeparator = true;
            this.etbReportHistoryLength.BackColor = System.Drawing.Color.White;
            this.etbReportHistoryLength.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbReportHistoryLength.Location = new System.Drawing.Point(696, 38);
            this.etbReportHistoryLength.Name = "etbReportHistoryLength";
            this.etbReportHistoryLength.ShowLeadingZeroesForHex = false;
            this.etbReportHistoryLength.Size = new System.Drawing.Size(100, 20);
            this.etbReportHistoryLength.TabIndex = 66;
            this.etbReportHistoryLength.Text = "1";
            this.etbReportHistoryLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblReportHistoryLength
            // 
            this.lblReportHistoryLength.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblReportHistoryLength.Location = new System.Drawing.Point(693, 7);
            this.lblReportHistoryLength.Name = "lblReportHistoryLength";
            this.lblReportHistoryLength.Size = new System.Drawing.Size(77, 26);
            this.lblReportHistoryLength.TabIndex = 64;
            this.lblReportHistoryLength.Text = "Report\r\nHistory Length";
            // 
            // lblAboveThresholdHistoryLength
            // 
            this.lblAboveThresholdHistoryLength.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAboveThresholdHistoryLength.Location = new System.Drawing.Point(9, 7);
            this.lblAboveThresholdHistoryLength.Name = "lblAboveThresholdHistoryLength";
            this.lblAboveThresholdHistoryLength.Size = new System.Drawing.Size(100, 26);
            this.lblAboveThresholdHistoryLength.TabIndex = 72;
            this.lblAboveThresholdHistoryLength.Text = "Above Threshold\r\nHistory Length";
            // 
            // etbMinRealStateBitCnt
            // 
            this.etbMinRealStateBitCnt._AllowNegative = false;
            this.etbMinRealStateBitCnt._BackColorError = System.Drawing.Color.OrangeRed;
            this.etbMinRealStateBitCnt._BackColorNegativ = System.Drawing.Color.LightBlue;
            this.etbMinRealStateBitCnt._BackColorNoError = System.Drawing.Color.White;
            this.etbMinRealStateBitCnt._BinaryDigits = -1;
            this.etbMinRealStateBitCnt._BinarySpaceCharDividerPosition = 8;
            this.etbMinRealStateBitCnt._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL;
            this.etbMinRealStateBitCnt._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.BYTE;
            this.etbMinRealStateBitCnt._MaxValue = 255D;
            this.etbMinRealStateBitCnt._MinValue = 0D;
            this.etbMinRealStateBitCnt._NumericPrecision = 0;
            this.etbMinRealStateBitCnt._RoundValue = 0;
            this.etbMinRealStateBitCnt._TimeSpanWrongKeyError = 250;
            this.etbMinRealStateBitCnt._UseNumberFormatGroupSeparator = true;
            this.etbMinRealStateBitCnt.BackColor = System.Drawing.Color.White;
            this.etbMinRealStateBitCnt.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.etbMinRealStateBitCnt.Location = new System.Drawing.Point(583, 38);
            this.etbMinRealStateBitCnt.Name = "etbMinRealStateBitCnt";
            this.etbMinRealStateBitCnt.ShowLeadingZeroesForHex = false;
            this.etbMinRealStateBitCnt.Size = new System.Drawing.Size(100, 20);
            this.etbMinRealStateBitCnt.TabIndex = 65;
            this.etbMinRealStateBitCnt.Text = "1";
            this.etbMinRealStateBitCnt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblMinRealStateBitCnt
            // 
            this.lblMinRealStateBitCnt.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMinRealStateBitCnt.Location = new System.Drawing.Point(580, 7);
            this.lblMinRealStateBitCnt.Name = "lblMinRealStateBitCnt";
            this.lblMinRealStateBitCnt.Size = new System.Drawing.Size(86, 26);
            this.lblMinRealStateBitCnt.TabIndex = 63;
            this.lblMinRealStateBitCnt.Text = "Min Real State\r\nBit Cnt";
            // 
            // etbRealStateHistoryLength
            // 
            this.etbRealStateHistoryLength._AllowNegative = false;
            this.etbRealStateHistoryLength._BackColorError = System.Drawing.Color.OrangeRed;
        }
    }
}
