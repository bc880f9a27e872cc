<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class EnhancedTrackbar
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If (Not Me.bDisposed) Then
                If (disposing) Then
                    'Trackbar und Textbox
                    For Each oControl As Control In Me.Controls
                        oControl.Dispose()
                    Next

                    Me.Tag = Nothing

                    If (Not (Me.components Is Nothing)) Then
                        Me.components.Dispose()
                    End If
                End If
            End If
        Finally
            Me.bDisposed = True
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblTrackBarFocusPreventDummy = New System.Windows.Forms.Label()
        Me.btZoomPlus = New System.Windows.Forms.Button()
        Me.lbZoomFactor = New System.Windows.Forms.Label()
        Me.btZoomMinus = New System.Windows.Forms.Button()
        Me.ELabelMax = New GarroVik.UserControls.EnhancedLabel()
        Me.ELabelMid = New GarroVik.UserControls.EnhancedLabel()
        Me.ELabelMin = New GarroVik.UserControls.EnhancedLabel()
        Me.InnerEnhancedTextbox = New GarroVik.UserControls.EnhancedTextbox(Me.components)
        Me.InnerTrackBar = New GarroVik.UserControls.SimpleTrackbar()
        CType(Me.InnerTrackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTrackBarFocusPreventDummy
        '
        Me.lblTrackBarFocusPreventDummy.BackColor = System.Drawing.Color.Transparent
        Me.lblTrackBarFocusPreventDummy.Location = New System.Drawing.Point(0, 33)
        Me.lblTrackBarFocusPreventDummy.Name = "lblTrackBarFocusPreventDummy"
        Me.lblTrackBarFocusPreventDummy.Size = New System.Drawing.Size(106, 23)
        Me.lblTrackBarFocusPreventDummy.TabIndex = 4
        '
        'btZoomPlus
        '
        Me.btZoomPlus.Cursor = System.Windows.Forms.Cursors.Default
        Me.btZoomPlus.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightGreen
        Me.btZoomPlus.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btZoomPlus.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btZoomPlus.Location = New System.Drawing.Point(67, 39)
        Me.btZoomPlus.Margin = New System.Windows.Forms.Padding(0)
        Me.btZoomPlus.Name = "btZoomPlus"
        Me.btZoomPlus.Size = New System.Drawing.Size(21, 21)
        Me.btZoomPlus.TabIndex = 5
        Me.btZoomPlus.Text = "+"
        Me.btZoomPlus.UseCompatibleTextRendering = True
        Me.btZoomPlus.UseVisualStyleBackColor = False
        Me.btZoomPlus.Visible = False
        '
        'lbZoomFactor
        '
        Me.lbZoomFactor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbZoomFactor.Location = New System.Drawing.Point(23, 39)
        Me.lbZoomFactor.Name = "lbZoomFactor"
        Me.lbZoomFactor.Size = New System.Drawing.Size(43, 21)
        Me.lbZoomFactor.TabIndex = 6
        Me.lbZoomFactor.Text = "0"
        Me.lbZoomFactor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lbZoomFactor.Visible = False
        '
        'btZoomMinus
        '
        Me.btZoomMinus.Cursor = System.Windows.Forms.Cursors.Default
        Me.btZoomMinus.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightCoral
        Me.btZoomMinus.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btZoomMinus.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btZoomMinus.Location = New System.Drawing.Point(1, 39)
        Me.btZoomMinus.Margin = New System.Windows.Forms.Padding(0)
        Me.btZoomMinus.Name = "btZoomMinus"
        Me.btZoomMinus.Size = New System.Drawing.Size(21, 21)
        Me.btZoomMinus.TabIndex = 7
        Me.btZoomMinus.Text = "-"
        Me.btZoomMinus.UseCompatibleTextRendering = True
        Me.btZoomMinus.UseVisualStyleBackColor = False
        Me.btZoomMinus.Visible = False
        '
        'ELabelMax
        '
        Me.ELabelMax._AutoSize = True
        Me.ELabelMax._BorderStyle3D = System.Windows.Forms.Border3DStyle.Flat
        Me.ELabelMax._GradientColorOne = System.Drawing.Color.Transparent
        Me.ELabelMax._GradientColorTwo = System.Drawing.Color.Transparent
        Me.ELabelMax._GradientMode = GarroVik.UserControls.EnhancedLabel.GradientModeEnum.Vertical
        Me.ELabelMax._TextDrawMode = GarroVik.UserControls.EnhancedLabel.TextDrawModeEnum.Right
        Me.ELabelMax.Location = New System.Drawing.Point(90, 32)
        Me.ELabelMax.Name = "ELabelMax"
        Me.ELabelMax.Size = New System.Drawing.Size(13, 27)
        Me.ELabelMax.TabIndex = 10
        Me.ELabelMax.Text = "Max"
        Me.ELabelMax.Visible = False
        '
        'ELabelMid
        '
        Me.ELabelMid._AutoSize = True
        Me.ELabelMid._BorderStyle3D = System.Windows.Forms.Border3DStyle.Flat
        Me.ELabelMid._GradientColorOne = System.Drawing.Color.Transparent
        Me.ELabelMid._GradientColorTwo = System.Drawing.Color.Transparent
        Me.ELabelMid._GradientMode = GarroVik.UserControls.EnhancedLabel.GradientModeEnum.Vertical
        Me.ELabelMid._TextDrawMode = GarroVik.UserControls.EnhancedLabel.TextDrawModeEnum.Right
        Me.ELabelMid.Location = New System.Drawing.Point(46, 32)
        Me.ELabelMid.Name = "ELabelMid"
        Me.ELabelMid.Size = New System.Drawing.Size(13, 24)
        Me.ELabelMid.TabIndex = 9
        Me.ELabelMid.Text = "Mid"
        Me.ELabelMid.Visible = False
        '
        'ELabelMin
        '
        Me.ELabelMin._AutoSize = True
        Me.ELabelMin._BorderStyle3D = System.Windows.Forms.Border3DStyle.Flat
        Me.ELabelMin._GradientColorOne = System.Drawing.Color.Transparent
        Me.ELabelMin._GradientColorTwo = System.Drawing.Color.Transparent
        Me.ELabelMin._GradientMode = GarroVik.UserControls.EnhancedLabel.GradientModeEnum.Vertical
        Me.ELabelMin._TextDrawMode = GarroVik.UserControls.EnhancedLabel.TextDrawModeEnum.Right
        Me.ELabelMin.Location = New System.Drawing.Point(4, 32)
        Me.ELabelMin.Name = "ELabelMin"
        Me.ELabelMin.Size = New System.Drawing.Size(13, 24)
        Me.ELabelMin.TabIndex = 8
        Me.ELabelMin.Text = "Min"
        Me.ELabelMin.Visible = False
        '
        'InnerEnhancedTextbox
        '
        Me.InnerEnhancedTextbox._AllowNegative = True
        Me.InnerEnhancedTextbox._BackColorError = System.Drawing.Color.OrangeRed
        Me.InnerEnhancedTextbox._BackColorNegativ = System.Drawing.Color.LightBlue
        Me.InnerEnhancedTextbox._BackColorNoError = System.Drawing.Color.White
        Me.InnerEnhancedTextbox._BinaryDigits = -1
        Me.InnerEnhancedTextbox._BinarySpaceCharDividerPosition = 8
        Me.InnerEnhancedTextbox._DisplayNumberType = GarroVik.UserControls.EnhancedTextbox.enNumberType.DECIMAL
        Me.InnerEnhancedTextbox._InputDataType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.DECIMAL
        Me.InnerEnhancedTextbox._MaxValue = 0R
        Me.InnerEnhancedTextbox._MinValue = 0R
        Me.InnerEnhancedTextbox._NumericPrecision = 0
        Me.InnerEnhancedTextbox._RoundValue = 0
        Me.InnerEnhancedTextbox._TimeSpanWrongKeyError = 250
        Me.InnerEnhancedTextbox._UseNumberFormatGroupSeparator = True
        Me.InnerEnhancedTextbox.BackColor = System.Drawing.Color.White
        Me.InnerEnhancedTextbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.InnerEnhancedTextbox.Location = New System.Drawing.Point(0, 62)
        Me.InnerEnhancedTextbox.Margin = New System.Windows.Forms.Padding(0)
        Me.InnerEnhancedTextbox.Name = "InnerEnhancedTextbox"
        Me.InnerEnhancedTextbox.Size = New System.Drawing.Size(106, 20)
        Me.InnerEnhancedTextbox.TabIndex = 0
        Me.InnerEnhancedTextbox.Text = "0"
        Me.InnerEnhancedTextbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'InnerTrackBar
        '
        Me.InnerTrackBar.AutoScaleDimensions = New System.Drawing.SizeF(0.0!, 0.0!)
        Me.InnerTrackBar.AutoScaleMode = System.Windows.Forms.AutoCompleteMode.None
        Me.InnerTrackBar.AutoSize = False
        Me.InnerTrackBar.Location = New System.Drawing.Point(-5, 3)
        Me.InnerTrackBar.Margin = New System.Windows.Forms.Padding(0)
        Me.InnerTrackBar.Maximum = 100
        Me.InnerTrackBar.Name = "InnerTrackBar"
        Me.InnerTrackBar.Size = New System.Drawing.Size(115, 42)
        Me.InnerTrackBar.TabIndex = 1
        Me.InnerTrackBar.TickFrequency = 50
        '
        'EnhancedTrackbar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Controls.Add(Me.ELabelMax)
        Me.Controls.Add(Me.ELabelMid)
        Me.Controls.Add(Me.ELabelMin)
        Me.Controls.Add(Me.btZoomMinus)
        Me.Controls.Add(Me.lbZoomFactor)
        Me.Controls.Add(Me.btZoomPlus)
        Me.Controls.Add(Me.InnerEnhancedTextbox)
        Me.Controls.Add(Me.InnerTrackBar)
        Me.Controls.Add(Me.lblTrackBarFocusPreventDummy)
        Me.Name = "EnhancedTrackbar"
        Me.Size = New System.Drawing.Size(106, 87)
        CType(Me.InnerTrackBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents InnerEnhancedTextbox As EnhancedTextbox
    Friend WithEvents InnerTrackBar As SimpleTrackbar
    Friend WithEvents lblTrackBarFocusPreventDummy As Label
    Friend WithEvents btZoomPlus As Button
    Friend WithEvents lbZoomFactor As Label
    Private WithEvents btZoomMinus As Button
    Friend WithEvents ELabelMin As EnhancedLabel
    Friend WithEvents ELabelMid As EnhancedLabel
    Friend WithEvents ELabelMax As EnhancedLabel
End Class
