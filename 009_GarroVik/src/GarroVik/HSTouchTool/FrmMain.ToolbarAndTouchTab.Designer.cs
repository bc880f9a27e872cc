using GarroVik.UserControls2;
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.IO.Ports;
using System.Net.NetworkInformation;
using System.Windows.Forms;
using static GarroVik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea;

namespace GarroVik.HSTouchTool;

public partial class FrmMain : UserControls.clsDPIAwarenessForm, UserControls.EnhancedDrawingArea.EnhancedDrawingArea.IForm
{
	/// <summary>
	/// Configures controls but never creates them, so all must exist before this runs; its closing
	/// ResumeLayout and EndInit calls end their setup.
	/// </summary>
	private void InitializeComponentPart2()
	{
		System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmMain));
		this.toolStripSeparator10.Margin = new System.Windows.Forms.Padding(10, 0, 5, 0);
		this.toolStripSeparator10.Name = "toolStripSeparator10";
		this.toolStripSeparator10.Size = new System.Drawing.Size(6, 25);
		// 
		// NewToolStripButton
		// 
		this.NewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.NewToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("NewToolStripButton.Image")));
		this.NewToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.NewToolStripButton.Name = "NewToolStripButton";
		this.NewToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.NewToolStripButton.Text = "&New";
		this.NewToolStripButton.Click += new System.EventHandler(this.NewToolStripButton_Click);
		// 
		// OpenToolStripButton
		// 
		this.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.OpenToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("OpenToolStripButton.Image")));
		this.OpenToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.OpenToolStripButton.Name = "OpenToolStripButton";
		this.OpenToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.OpenToolStripButton.Text = "&Open";
		this.OpenToolStripButton.Click += new System.EventHandler(this.OpenToolStripButton_Click);
		// 
		// SaveAsToolStripButton
		// 
		this.SaveAsToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.SaveAsToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("SaveAsToolStripButton.Image")));
		this.SaveAsToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.SaveAsToolStripButton.Name = "SaveAsToolStripButton";
		this.SaveAsToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.SaveAsToolStripButton.Text = "SaveAs...";
		this.SaveAsToolStripButton.Click += new System.EventHandler(this.SaveAsToolStripButton_Click);
		// 
		// SaveToolStripButton
		// 
		this.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.SaveToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("SaveToolStripButton.Image")));
		this.SaveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.SaveToolStripButton.Name = "SaveToolStripButton";
		this.SaveToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.SaveToolStripButton.Text = "&Save";
		this.SaveToolStripButton.Click += new System.EventHandler(this.SaveToolStripButton_Click);
		// 
		// toolStripSeparator
		// 
		this.toolStripSeparator.Name = "toolStripSeparator";
		this.toolStripSeparator.Size = new System.Drawing.Size(6, 25);
		// 
		// CutToolStripButton
		// 
		this.CutToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.CutToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("CutToolStripButton.Image")));
		this.CutToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.CutToolStripButton.Margin = new System.Windows.Forms.Padding(8, 1, 0, 2);
		this.CutToolStripButton.Name = "CutToolStripButton";
		this.CutToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.CutToolStripButton.Text = "C&ut";
		this.CutToolStripButton.Visible = false;
		// 
		// CopyToolStripButton
		// 
		this.CopyToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.CopyToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("CopyToolStripButton.Image")));
		this.CopyToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.CopyToolStripButton.Name = "CopyToolStripButton";
		this.CopyToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.CopyToolStripButton.Text = "&Copy";
		this.CopyToolStripButton.Visible = false;
		// 
		// PasteToolStripButton
		// 
		this.PasteToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.PasteToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("PasteToolStripButton.Image")));
		this.PasteToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.PasteToolStripButton.Margin = new System.Windows.Forms.Padding(0, 1, 5, 2);
		this.PasteToolStripButton.Name = "PasteToolStripButton";
		this.PasteToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.PasteToolStripButton.Text = "&Paste";
		this.PasteToolStripButton.Visible = false;
		// 
		// FlashToolStripSeparator
		// 
		this.FlashToolStripSeparator.Name = "FlashToolStripSeparator";
		this.FlashToolStripSeparator.Size = new System.Drawing.Size(6, 25);
		this.FlashToolStripSeparator.Visible = false;
		// 
		// OpenFlashFileToolStripButton
		// 
		this.OpenFlashFileToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.OpenFlashFileToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("OpenFlashFileToolStripButton.Image")));
		this.OpenFlashFileToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.OpenFlashFileToolStripButton.Name = "OpenFlashFileToolStripButton";
		this.OpenFlashFileToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.OpenFlashFileToolStripButton.Text = "Open Flash Image File";
		this.OpenFlashFileToolStripButton.Click += new System.EventHandler(this.OpenFlashFileToolStripButton_Click);
		// 
		// FlashFirmwareToolStripButton
		// 
		this.FlashFirmwareToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.FlashFirmwareToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("FlashFirmwareToolStripButton.Image")));
		this.FlashFirmwareToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.FlashFirmwareToolStripButton.Name = "FlashFirmwareToolStripButton";
		this.FlashFirmwareToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.FlashFirmwareToolStripButton.Text = "Flash Firmware";
		this.FlashFirmwareToolStripButton.Click += new System.EventHandler(this.FlashFirmwareToolStripButton_Click);
		// 
		// FlashDownloadToolStripButton
		// 
		this.FlashDownloadToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.FlashDownloadToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("FlashDownloadToolStripButton.Image")));
		this.FlashDownloadToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.FlashDownloadToolStripButton.Name = "FlashDownloadToolStripButton";
		this.FlashDownloadToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.FlashDownloadToolStripButton.Text = "Flash Firmware And Download";
		this.FlashDownloadToolStripButton.Visible = false;
		this.FlashDownloadToolStripButton.Click += new System.EventHandler(this.FlashDownloadToolStripButton_Click);
		// 
		// toolStripSeparator7
		// 
		this.toolStripSeparator7.Name = "toolStripSeparator7";
		this.toolStripSeparator7.Size = new System.Drawing.Size(6, 25);
		// 
		// UploadToolStripButton
		// 
		this.UploadToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.UploadToolStripButton.Image = (System.Drawing.Image)resources.GetObject("UploadToolStripButton.Image");
		this.UploadToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.UploadToolStripButton.Margin = new System.Windows.Forms.Padding(8, 1, 0, 2);
		this.UploadToolStripButton.Name = "UploadToolStripButton";
		this.UploadToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.UploadToolStripButton.Text = "Upload";
		this.UploadToolStripButton.Click += new System.EventHandler(this.UploadToolStripButton_Click);
		// 
		// DownloadToolStripButton
		// 
		this.DownloadToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.DownloadToolStripButton.Image = (System.Drawing.Image)resources.GetObject("DownloadToolStripButton.Image");
		this.DownloadToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.DownloadToolStripButton.Name = "DownloadToolStripButton";
		this.DownloadToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.DownloadToolStripButton.Text = "Download";
		this.DownloadToolStripButton.ToolTipText = "Download";
		this.DownloadToolStripButton.Click += new System.EventHandler(this.DownloadToolStripButton_Click);
		// 
		// CTRevLabel
		// 
		this.CTRevLabel.Font = new System.Drawing.Font("Tahoma", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.CTRevLabel.ForeColor = System.Drawing.Color.Navy;
		this.CTRevLabel.Name = "CTRevLabel";
		this.CTRevLabel.Size = new System.Drawing.Size(0, 22);
		this.CTRevLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// VerifyStripButton
		// 
		this.VerifyStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.VerifyStripButton.Image = ((System.Drawing.Image)(resources.GetObject("VerifyStripButton.Image")));
		this.VerifyStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.VerifyStripButton.Name = "VerifyStripButton";
		this.VerifyStripButton.Size = new System.Drawing.Size(23, 22);
		this.VerifyStripButton.Text = "Verify";
		this.VerifyStripButton.Click += new System.EventHandler(this.VerifyStripButton_Click);
		// 
		// ToolStripSeparator9
		// 
		this.ToolStripSeparator9.Name = "ToolStripSeparator9";
		this.ToolStripSeparator9.Size = new System.Drawing.Size(6, 25);
		this.ToolStripSeparator9.Visible = false;
		// 
		// HelpToolStripButton
		// 
		this.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.HelpToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("HelpToolStripButton.Image")));
		this.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.HelpToolStripButton.Margin = new System.Windows.Forms.Padding(6, 1, 0, 2);
		this.HelpToolStripButton.Name = "HelpToolStripButton";
		this.HelpToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.HelpToolStripButton.Text = "He&lp";
		this.HelpToolStripButton.Visible = false;
		// 
		// ToolStripSeparator6
		// 
		this.ToolStripSeparator6.Name = "ToolStripSeparator6";
		this.ToolStripSeparator6.Size = new System.Drawing.Size(6, 25);
		this.ToolStripSeparator6.Visible = false;
		// 
		// CreateToolStripButton
		//
		this.CreateToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.CreateToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("CreateToolStripButton.Image")));
		this.CreateToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.CreateToolStripButton.Margin = new System.Windows.Forms.Padding(8, 1, 0, 2);
		this.CreateToolStripButton.Name = "CreateToolStripButton";
		this.CreateToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.CreateToolStripButton.Text = "Anlegen";
		this.CreateToolStripButton.Visible = false;
		// 
		// RenameToolStripButton
		// 
		this.RenameToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.RenameToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("RenameToolStripButton.Image")));
		this.RenameToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.RenameToolStripButton.Name = "RenameToolStripButton";
		this.RenameToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.RenameToolStripButton.Text = "Rename";
		this.RenameToolStripButton.ToolTipText = "Umbennen";
		this.RenameToolStripButton.Visible = false;
		// 
		// DuplicateToolStripButton
		// 
		this.DuplicateToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.DuplicateToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("DuplicateToolStripButton.Image")));
		this.DuplicateToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.DuplicateToolStripButton.Name = "DuplicateToolStripButton";
		this.DuplicateToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.DuplicateToolStripButton.Text = "Duplizieren";
		this.DuplicateToolStripButton.Visible = false;
		// 
		// DeleteToolStripButton
		// 
		this.DeleteToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
		this.DeleteToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("DeleteToolStripButton.Image")));
		this.DeleteToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
		this.DeleteToolStripButton.Margin = new System.Windows.Forms.Padding(0, 1, 8, 2);
		this.DeleteToolStripButton.Name = "DeleteToolStripButton";
		this.DeleteToolStripButton.Size = new System.Drawing.Size(23, 22);
		this.DeleteToolStripButton.Text = "Löschen";
		this.DeleteToolStripButton.Visible = false;
		// 
		// toolStripSeparator11
		// 
		this.toolStripSeparator11.Name = "toolStripSeparator11";
		this.toolStripSeparator11.Size = new System.Drawing.Size(6, 25);
		this.toolStripSeparator11.Visible = false;
		// 
		// scMainSplitContainer
		// 
		this.scMainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill;
		this.scMainSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
		this.scMainSplitContainer.IsSplitterFixed = true;
		this.scMainSplitContainer.Location = new System.Drawing.Point(0, 28);
		this.scMainSplitContainer.Name = "scMainSplitContainer";
		this.scMainSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal;
		// 
		// scMainSplitContainer.Panel1
		// 
		this.scMainSplitContainer.Panel1.Controls.Add(this.pnlView);
		// 
		// scMainSplitContainer.Panel2
		// 
		this.scMainSplitContainer.Panel2.Controls.Add(this.pnlControl);
		this.scMainSplitContainer.Size = new System.Drawing.Size(1079, 911);
		this.scMainSplitContainer.SplitterDistance = 248;
		this.scMainSplitContainer.SplitterWidth = 1;
		this.scMainSplitContainer.TabIndex = 31;
		// 
		// pnlView
		// 
		this.pnlView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
		this.pnlView.Controls.Add(this.pnlDisplay);
		this.pnlView.Dock = System.Windows.Forms.DockStyle.Fill;
		this.pnlView.Location = new System.Drawing.Point(0, 0);
		this.pnlView.Name = "pnlView";
		this.pnlView.Size = new System.Drawing.Size(1079, 248);
		this.pnlView.TabIndex = 0;
		// 
		// pnlDisplay
		// 
		this.pnlDisplay.BackColor = System.Drawing.SystemColors.Control;
		this.pnlDisplay.Controls.Add(this.lblLD);
		this.pnlDisplay.Controls.Add(this.ctpbLED);
		this.pnlDisplay.Controls.Add(this.enhDrawingArea);
		this.pnlDisplay.Controls.Add(this.pbDisplay);
		this.pnlDisplay.Controls.Add(this.lbl255);
		this.pnlDisplay.Controls.Add(this.lbl0);
		this.pnlDisplay.Controls.Add(this.lblRightBottomEdge);
		this.pnlDisplay.Controls.Add(this.lblLeftTopEdge);
		this.pnlDisplay.Controls.Add(this.gbPanel);
		this.pnlDisplay.Controls.Add(this.gbTypeSelector);
		this.pnlDisplay.Controls.Add(this.lblPanelBackground);
		this.pnlDisplay.Dock = System.Windows.Forms.DockStyle.Fill;
		this.pnlDisplay.Location = new System.Drawing.Point(0, 0);
		this.pnlDisplay.Name = "pnlDisplay";
		this.pnlDisplay.Padding = new System.Windows.Forms.Padding(0, 1, 0, 0);
		this.pnlDisplay.Size = new System.Drawing.Size(1077, 246);
		this.pnlDisplay.TabIndex = 0;
		// 
		// lblLD
		// 
		this.lblLD.AutoEllipsis = true;
		this.lblLD.AutoSize = true;
		this.lblLD.BackColor = System.Drawing.Color.Transparent;
		this.lblLD.Font = new System.Drawing.Font("Arial", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.lblLD.Location = new System.Drawing.Point(743, 33);
		this.lblLD.Name = "lblLD";
		this.lblLD.Size = new System.Drawing.Size(56, C_CRITICAL_NUMBER_OF_BUTTONS);
		this.lblLD.TabIndex = 35;
		this.lblLD.Text = "GARROVIK";
		// 
		// ctpbLED
		// 
		this.ctpbLED.BackColor = System.Drawing.Color.Transparent;
		this.ctpbLED.BackImage = null;
		this.ctpbLED.DrawAText = true;
		this.ctpbLED.DrawStringCalculateFontSizeSteps = 2;
		this.ctpbLED.DrawStringFont = new System.Drawing.Font("Tahoma", 36F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.ctpbLED.DrawStringFontColor = System.Drawing.Color.White;
		this.ctpbLED.DrawStringFontSizeCalculation = true;
		this.ctpbLED.DrawStringMaxFontSize = 64;
		this.ctpbLED.DrawStringPaddingX = 10;
		this.ctpbLED.DrawStringPaddingY = 5;
		this.ctpbLED.DrawStringText = "-  -  -  -";
		this.ctpbLED.Enabled = false;
		this.ctpbLED.FillColor = System.Drawing.Color.Gray;
		this.ctpbLED.GlassColor = System.Drawing.Color.Transparent;
		this.ctpbLED.GlassMode = false;
		this.ctpbLED.LineWidth = 2;
		this.ctpbLED.Location = new System.Drawing.Point(320, 84);
		this.ctpbLED.Name = "ctpbLED";
		this.ctpbLED.Opacity = 33;
		this.ctpbLED.Shape = GarroVik.UserControls.ClickThroughPicturebox.EnShapes.Ellipse;
		this.ctpbLED.Size = new System.Drawing.Size(200, 76);
		this.ctpbLED.TabIndex = 48;
		this.ctpbLED.TransparentKey = System.Drawing.Color.White;
		// 
		// enhDrawingArea
		// 
		this.enhDrawingArea.ActiveTool = UserControls.EnhancedDrawingArea.EnhancedDrawingArea.DrawToolType.Pointer;
		this.enhDrawingArea.BackColor = System.Drawing.Color.AliceBlue;
		this.enhDrawingArea.DrawColor = System.Drawing.Color.Red;
		this.enhDrawingArea.DrawingPenType = UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.DrawingToolPen;
		this.enhDrawingArea.GraphicsList = null;
		this.enhDrawingArea.LimitObjectsToDrawingArea = true;
		this.enhDrawingArea.Location = new System.Drawing.Point(31, C_MAX_NUMBER_OF_BUTTONS);
		this.enhDrawingArea.Margin = new System.Windows.Forms.Padding(4);
		this.enhDrawingArea.Name = "enhDrawingArea";
		this.enhDrawingArea.Owner = null;
		this.enhDrawingArea.SelectedColor = System.Drawing.Color.Blue;
		this.enhDrawingArea.SelectedPenType = UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.DrawingToolSelectedPenDotted;
		this.enhDrawingArea.Size = new System.Drawing.Size(768, 186);
		this.enhDrawingArea.TabIndex = 47;
		this.enhDrawingArea.UnSelectedColor = System.Drawing.Color.Black;
		this.enhDrawingArea.UnSelectedPenType = UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.DrawingToolUnselectedPen;
		this.enhDrawingArea.UserAddingSelectedColor = System.Drawing.Color.Blue;
		this.enhDrawingArea.UserAddingSelectedPenType = UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.DrawingToolPen;
		this.enhDrawingArea.UserAddingUnSelectedColor = System.Drawing.Color.Black;
		this.enhDrawingArea.UserAddingUnSelectedPenType = UserControls.EnhancedDrawingArea.clsDrawingPens.PenType.DrawingToolPen;

		// Add event handlers for the EnhancedDrawingArea control
		this.enhDrawingArea.EventToolObjectSelectionChanged +=
			new UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EventToolObjectSelectionChangedEventHandler(EnhDrawingArea_EventToolObjectSelectionChanged);
		this.enhDrawingArea.EventToolObjectUserSelected +=
			new UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EventToolObjectUserSelectedEventHandler(EnhDrawingArea_EventToolObjectUserSelected);
		this.enhDrawingArea.EventToolObjectAdded +=
			new UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EventToolObjectAddedEventHandler(EnhDrawingArea_EventToolObjectAdded);
		this.enhDrawingArea.EventToolObjectAddSizing +=
			new UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EventToolObjectAddSizingEventHandler(EnhDrawingArea_EventToolObjectAddSizing);
		this.enhDrawingArea.EventToolObjectAddSizedAdded +=
			new UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EventToolObjectAddSizedAddedEventHandler(EnhDrawingArea_EventToolObjectAddSizedAdded);
		 this.enhDrawingArea.EventToolObjectSizing +=
			new UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EventToolObjectSizingEventHandler(EnhDrawingArea_EventToolObjectSizing);
		this.enhDrawingArea.EventToolObjectSized +=
			new UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EventToolObjectSizedEventHandler(EnhDrawingArea_EventToolObjectSized);
		this.enhDrawingArea.EventToolObjectMoving += 
			new UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EventToolObjectMovingEventHandler(EnhDrawingArea_EventToolObjectMoving);
		this.enhDrawingArea.EventToolObjectMoved += 
			new UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EventToolObjectMovedEventHandler(EnhDrawingArea_EventToolObjectMoved);
		this.enhDrawingArea.EventToolObjectRemoved +=
			new UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EventToolObjectRemovedEventHandler(EnhDrawingArea_EventToolObjectRemoved);
		this.enhDrawingArea.EventToolObjectAllRemoved +=
			new UserControls.EnhancedDrawingArea.EnhancedDrawingArea.EventToolObjectAllRemovedEventHandler(EnhDrawingArea_EventToolObjectAllRemoved);
		
		this.enhDrawingArea.Load +=
			new System.EventHandler(EnhDrawingArea_Load);
		this.enhDrawingArea.KeyUp +=
			new System.Windows.Forms.KeyEventHandler(this.EnhDrawingArea_KeyUp);
		this.enhDrawingArea.MouseClick +=
			new System.Windows.Forms.MouseEventHandler(this.EnhDrawingArea_MouseClick);

		// 
		// pbDisplay
		// 
		this.pbDisplay.BackColor = System.Drawing.Color.DimGray;
		this.pbDisplay.Location = new System.Drawing.Point(28, 27);
		this.pbDisplay.Name = "pbDisplay";
		this.pbDisplay.Size = new System.Drawing.Size(774, 192);
		this.pbDisplay.TabIndex = 0;
		this.pbDisplay.TabStop = false;
		// 
		// lbl255
		// 
		this.lbl255.AutoSize = true;
		this.lbl255.BackColor = System.Drawing.Color.Transparent;
		this.lbl255.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.lbl255.ForeColor = System.Drawing.Color.Red;
		this.lbl255.Location = new System.Drawing.Point(754, 224);
		this.lbl255.Name = "lbl255";
		this.lbl255.Size = new System.Drawing.Size(53, 13);
		this.lbl255.TabIndex = 38;
		this.lbl255.Text = "255,255";
		// 
		// lbl0
		// 
		this.lbl0.AutoSize = true;
		this.lbl0.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.lbl0.ForeColor = System.Drawing.Color.Blue;
		this.lbl0.Location = new System.Drawing.Point(8, 8);
		this.lbl0.Name = "lbl0";
		this.lbl0.Size = new System.Drawing.Size(53, 13);
		this.lbl0.TabIndex = 1;
		this.lbl0.Text = "   0,0    ";
		// 
		// lblRightBottomEdge
		// 
		this.lblRightBottomEdge.BackColor = System.Drawing.Color.Red;
		this.lblRightBottomEdge.Location = new System.Drawing.Point(796, 213);
		this.lblRightBottomEdge.Name = "lblRightBottomEdge";
		this.lblRightBottomEdge.Size = new System.Drawing.Size(10, 10);
		this.lblRightBottomEdge.TabIndex = 39;
		// 
		// lblLeftTopEdge
		// 
		this.lblLeftTopEdge.BackColor = System.Drawing.Color.Blue;
		this.lblLeftTopEdge.Location = new System.Drawing.Point(24, 23);
		this.lblLeftTopEdge.Name = "lblLeftTopEdge";
		this.lblLeftTopEdge.Size = new System.Drawing.Size(10, 10);
		this.lblLeftTopEdge.TabIndex = 37;
		// 
		// gbPanel
		// 
		this.gbPanel.Controls.Add(this.btnAddPanel);
		this.gbPanel.Controls.Add(this.btnBack);
		this.gbPanel.Controls.Add(this.btnFront);
		this.gbPanel.Controls.Add(this.elbTools);
		this.gbPanel.Controls.Add(this.btnRemovePanel);
		this.gbPanel.Controls.Add(this.btnClearPanel);
		this.gbPanel.Controls.Add(this.btnSelectPanel);
		this.gbPanel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
		this.gbPanel.Location = new System.Drawing.Point(828, -2);
		this.gbPanel.Name = "gbPanel";
		this.gbPanel.Size = new System.Drawing.Size(228, 245);
		this.gbPanel.TabIndex = 0;
		this.gbPanel.TabStop = false;
		// 
		// btnAddPanel
		// 
		this.btnAddPanel.Font = new System.Drawing.Font("Microsoft Sans Serif", 12.75F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.btnAddPanel.Image = global::GarroVik.HSTouchTool.Properties.Resources.breakpoint_add;
		this.btnAddPanel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.btnAddPanel.Location = new System.Drawing.Point(114, 66);
		this.btnAddPanel.Name = "btnAddPanel";
		this.btnAddPanel.Size = new System.Drawing.Size(110, 60);
		this.btnAddPanel.TabIndex = 3;
		this.btnAddPanel.Text = "Add";
		this.btnAddPanel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		this.btnAddPanel.UseVisualStyleBackColor = true;
		this.btnAddPanel.Click += new System.EventHandler(this.BtnAddPanel_Click);
		// 
		// btnBack
		// 
		this.btnBack.Font = new System.Drawing.Font("Microsoft Sans Serif", 12.75F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.btnBack.Image = global::GarroVik.HSTouchTool.Properties.Resources.element_stop2;
		this.btnBack.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.btnBack.Location = new System.Drawing.Point(3, 184);
		this.btnBack.Name = "btnBack";
		this.btnBack.Size = new System.Drawing.Size(110, 60);
		this.btnBack.TabIndex = 2;
		this.btnBack.Text = "Back";
		this.btnBack.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		this.btnBack.UseVisualStyleBackColor = true;
		this.btnBack.Click += new System.EventHandler(this.BtnBack_Click);
		// 
		// btnFront
		// 
		this.btnFront.Font = new System.Drawing.Font("Microsoft Sans Serif", 12.75F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.btnFront.Image = global::GarroVik.HSTouchTool.Properties.Resources.element_stop;
		this.btnFront.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.btnFront.Location = new System.Drawing.Point(3, 125);
		this.btnFront.Name = "btnFront";
		this.btnFront.Size = new System.Drawing.Size(110, 60);
		this.btnFront.TabIndex = 1;
		this.btnFront.Text = "Front";
		this.btnFront.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		this.btnFront.UseVisualStyleBackColor = true;
		this.btnFront.Click += new System.EventHandler(this.BtnFront_Click);
		// 
		// elbTools
		// 
		this.elbTools._GradientColorTwo = System.Drawing.Color.Transparent;
		this.elbTools._GradientMode = UserControls.EnhancedLabel.GradientModeEnum.Horizontal;
		this.elbTools.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.elbTools.Location = new System.Drawing.Point(4, 8);
		this.elbTools.Name = "elbTools";
		this.elbTools.Size = new System.Drawing.Size(223, 56);
		this.elbTools.TabIndex = 53;
		this.elbTools.Text = "     Drawing / \r\nSelection Tools";
		this.elbTools.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
		// 
		// btnRemovePanel
		// 
		this.btnRemovePanel.Font = new System.Drawing.Font("Microsoft Sans Serif", 12.75F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.btnRemovePanel.Image = global::GarroVik.HSTouchTool.Properties.Resources.breakpoint_selection_delete;
		this.btnRemovePanel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.btnRemovePanel.Location = new System.Drawing.Point(114, 125);
		this.btnRemovePanel.Name = "btnRemovePanel";
		this.btnRemovePanel.Size = new System.Drawing.Size(110, 60);
		this.btnRemovePanel.TabIndex = 4;
		this.btnRemovePanel.Text = "Delete";
		this.btnRemovePanel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		this.btnRemovePanel.UseVisualStyleBackColor = true;
		this.btnRemovePanel.Click += new System.EventHandler(this.BtnRemovePanel_Click);
		// 
		// btnClearPanel
		// 
		this.btnClearPanel.Font = new System.Drawing.Font("Microsoft Sans Serif", 12.75F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.btnClearPanel.Image = global::GarroVik.HSTouchTool.Properties.Resources.delete2;
		this.btnClearPanel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.btnClearPanel.Location = new System.Drawing.Point(114, 184);
		this.btnClearPanel.Name = "btnClearPanel";
		this.btnClearPanel.Size = new System.Drawing.Size(110, 60);
		this.btnClearPanel.TabIndex = 5;
		this.btnClearPanel.Text = "Clear";
		this.btnClearPanel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		this.btnClearPanel.UseVisualStyleBackColor = true;
		this.btnClearPanel.Click += new System.EventHandler(this.BtnClearPanel_Click);
		// 
		// btnSelectPanel
		// 
		this.btnSelectPanel.Font = new System.Drawing.Font("Microsoft Sans Serif", 12.75F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.btnSelectPanel.Image = global::GarroVik.HSTouchTool.Properties.Resources.selection;
		this.btnSelectPanel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
		this.btnSelectPanel.Location = new System.Drawing.Point(3, 66);
		this.btnSelectPanel.Name = "btnSelectPanel";
		this.btnSelectPanel.Size = new System.Drawing.Size(110, 60);
		this.btnSelectPanel.TabIndex = 0;
		this.btnSelectPanel.Text = "Select";
		this.btnSelectPanel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		this.btnSelectPanel.UseVisualStyleBackColor = true;
		this.btnSelectPanel.Click += new System.EventHandler(this.BtnSelectPanel_Click);
		// 
		// gbTypeSelector
		// 
		this.gbTypeSelector.BackColor = System.Drawing.Color.Gainsboro;
		this.gbTypeSelector.BorderColor = System.Drawing.Color.Gainsboro;
		this.gbTypeSelector.Controls.Add(this.rbLINHSTypeStandard);
		this.gbTypeSelector.Controls.Add(this.rbLINHSTypeEndurance);
		this.gbTypeSelector.Controls.Add(this.rbHSCTouchUDWRK);
		this.gbTypeSelector.Controls.Add(this.rbHSTouchUD);
		this.gbTypeSelector.Controls.Add(this.rbLINHSTypeAlvelia);
		this.gbTypeSelector.Controls.Add(this.rbHSTouchIL);
		this.gbTypeSelector.Location = new System.Drawing.Point(28, 208);
		this.gbTypeSelector.Name = "gbTypeSelector";
		this.gbTypeSelector.Size = new System.Drawing.Size(392, 32);
		this.gbTypeSelector.TabIndex = 51;
		this.gbTypeSelector.TabStop = false;
		// 
		// rbLINHSTypeStandard
		// 
		this.rbLINHSTypeStandard.AutoCheck = false;
		this.rbLINHSTypeStandard.AutoSize = true;
		this.rbLINHSTypeStandard.BackColor = System.Drawing.Color.Gainsboro;
		this.rbLINHSTypeStandard.Checked = true;
		this.rbLINHSTypeStandard.Location = new System.Drawing.Point(0, 13);
		this.rbLINHSTypeStandard.Name = "rbLINHSTypeStandard";
		this.rbLINHSTypeStandard.Size = new System.Drawing.Size(68, 17);
		this.rbLINHSTypeStandard.TabIndex = 76;
		this.rbLINHSTypeStandard.TabStop = true;
		this.rbLINHSTypeStandard.Text = "Standard";
		this.rbLINHSTypeStandard.UseVisualStyleBackColor = false;
		this.rbLINHSTypeStandard.CheckedChanged += new System.EventHandler(this.RbLINHSTypeStandard_CheckedChanged);
		this.rbLINHSTypeStandard.Click += new System.EventHandler(this.RbLINHSTypeStandard_Click);
		// 
		// rbLINHSTypeEndurance
		// 
		this.rbLINHSTypeEndurance.AutoCheck = false;
		this.rbLINHSTypeEndurance.AutoSize = true;
		this.rbLINHSTypeEndurance.BackColor = System.Drawing.Color.Gainsboro;
		this.rbLINHSTypeEndurance.Location = new System.Drawing.Point(190, 13);
		this.rbLINHSTypeEndurance.Name = "rbLINHSTypeEndurance";
		this.rbLINHSTypeEndurance.Size = new System.Drawing.Size(77, 17);
		this.rbLINHSTypeEndurance.TabIndex = 78;
		this.rbLINHSTypeEndurance.Text = "Endurance";
		this.rbLINHSTypeEndurance.UseVisualStyleBackColor = false;
		this.rbLINHSTypeEndurance.CheckedChanged += new System.EventHandler(this.RbLINHSTypeEndurance_CheckedChanged);
		this.rbLINHSTypeEndurance.Click += new System.EventHandler(this.RbLINHSTypeEndurance_Click);
		// 
		// rbHSCTouchUDWRK
		// 
		this.rbHSCTouchUDWRK.AutoCheck = false;
		this.rbHSCTouchUDWRK.BackColor = System.Drawing.Color.Gainsboro;
		this.rbHSCTouchUDWRK.Location = new System.Drawing.Point(225, 13);
		this.rbHSCTouchUDWRK.Name = "rbHSCTouchUDWRK";
		this.rbHSCTouchUDWRK.Size = new System.Drawing.Size(186, 18);
		this.rbHSCTouchUDWRK.TabIndex = 2;
		this.rbHSCTouchUDWRK.Text = "HSC-Touch-UD-WRK";
		this.rbHSCTouchUDWRK.UseVisualStyleBackColor = false;
		this.rbHSCTouchUDWRK.CheckedChanged += new System.EventHandler(this.RbHSCTouchUDWRK_CheckedChanged);
		this.rbHSCTouchUDWRK.Click += new System.EventHandler(this.RbHSCTouchUDWRK_Click);
		// 
		// rbHSTouchUD
		// 
		this.rbHSTouchUD.AutoCheck = false;
		this.rbHSTouchUD.AutoSize = true;
		this.rbHSTouchUD.BackColor = System.Drawing.Color.Gainsboro;
		this.rbHSTouchUD.Checked = true;
		this.rbHSTouchUD.Location = new System.Drawing.Point(0, 13);
		this.rbHSTouchUD.Name = "rbHSTouchUD";
		this.rbHSTouchUD.Size = new System.Drawing.Size(93, 17);
		this.rbHSTouchUD.TabIndex = 0;
		this.rbHSTouchUD.TabStop = true;
		this.rbHSTouchUD.Text = "HS-Touch-UD";
		this.rbHSTouchUD.UseVisualStyleBackColor = false;
		this.rbHSTouchUD.CheckedChanged += new System.EventHandler(this.RbHSTouchUD_CheckedChanged);
		this.rbHSTouchUD.Click += new System.EventHandler(this.RbHSTouchUD_Click);
		// 
		// rbLINHSTypeAlvelia
		// 
		this.rbLINHSTypeAlvelia.AutoCheck = false;
		this.rbLINHSTypeAlvelia.AutoSize = true;
		this.rbLINHSTypeAlvelia.BackColor = System.Drawing.Color.Gainsboro;
		this.rbLINHSTypeAlvelia.Location = new System.Drawing.Point(98, 13);
		this.rbLINHSTypeAlvelia.Name = "rbLINHSTypeAlvelia";
		this.rbLINHSTypeAlvelia.Size = new System.Drawing.Size(65, 17);
		this.rbLINHSTypeAlvelia.TabIndex = 77;
		this.rbLINHSTypeAlvelia.Text = "Alvelia";
		this.rbLINHSTypeAlvelia.UseVisualStyleBackColor = false;
		this.rbLINHSTypeAlvelia.CheckedChanged += new System.EventHandler(this.RbLINHSTypeAlvelia_CheckedChanged);
		this.rbLINHSTypeAlvelia.Click += new System.EventHandler(this.RbLINHSTypeAlvelia_Click);
		// 
		// rbHSTouchIL
		// 
		this.rbHSTouchIL.AutoCheck = false;
		this.rbHSTouchIL.AutoSize = true;
		this.rbHSTouchIL.BackColor = System.Drawing.Color.Gainsboro;
		this.rbHSTouchIL.Location = new System.Drawing.Point(118, 13);
		this.rbHSTouchIL.Name = "rbHSTouchIL";
		this.rbHSTouchIL.Size = new System.Drawing.Size(86, 17);
		this.rbHSTouchIL.TabIndex = 1;
		this.rbHSTouchIL.Text = "HS-Touch-IL";
		this.rbHSTouchIL.UseVisualStyleBackColor = false;
		this.rbHSTouchIL.CheckedChanged += new System.EventHandler(this.RbHSTouchIL_CheckedChanged);
		this.rbHSTouchIL.Click += new System.EventHandler(this.RbHSTouchIL_Click);
		// 
		// lblPanelBackground
		// 
		this.lblPanelBackground.BackColor = System.Drawing.Color.Gainsboro;
		this.lblPanelBackground.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
		this.lblPanelBackground.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.lblPanelBackground.Location = new System.Drawing.Point(6, 5);
		this.lblPanelBackground.Name = "lblPanelBackground";
		this.lblPanelBackground.Size = new System.Drawing.Size(817, 236);
		this.lblPanelBackground.TabIndex = 46;
		this.lblPanelBackground.Text = "Touch Panel Design";
		this.lblPanelBackground.TextAlign = System.Drawing.ContentAlignment.TopCenter;
		// 
		// pnlControl
		// 
		this.pnlControl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
		this.pnlControl.Controls.Add(this.scBottomSplitContainer);
		this.pnlControl.Dock = System.Windows.Forms.DockStyle.Fill;
		this.pnlControl.Location = new System.Drawing.Point(0, 0);
		this.pnlControl.Name = "pnlControl";
		this.pnlControl.Size = new System.Drawing.Size(1079, 662);
		this.pnlControl.TabIndex = 0;
		// 
		// scBottomSplitContainer
		// 
		this.scBottomSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill;
		this.scBottomSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
		this.scBottomSplitContainer.IsSplitterFixed = true;
		this.scBottomSplitContainer.Location = new System.Drawing.Point(0, 0);
		this.scBottomSplitContainer.Name = "scBottomSplitContainer";
		this.scBottomSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal;
		// 
		// scBottomSplitContainer.Panel1
		// 
		this.scBottomSplitContainer.Panel1.AutoScroll = true;
		this.scBottomSplitContainer.Panel1.Controls.Add(this.etcParameter);
		this.scBottomSplitContainer.Panel1.Controls.Add(this.lblHintText);
		this.scBottomSplitContainer.Panel1.Controls.Add(this.gbListViewView);
		this.scBottomSplitContainer.Panel1.Controls.Add(this.lblHint);
		this.scBottomSplitContainer.Panel1.Controls.Add(this.btnModify);
		this.scBottomSplitContainer.Panel1.Controls.Add(this.btnClear);
		this.scBottomSplitContainer.Panel1.Controls.Add(this.lvButtonList);
		this.scBottomSplitContainer.Panel1.Controls.Add(this.btnRemove);
		this.scBottomSplitContainer.Panel1.Controls.Add(this.btnNew);
		this.scBottomSplitContainer.Panel1.Controls.Add(this.btnAdd);
		this.scBottomSplitContainer.Panel1.Controls.Add(this.elbButtonList);
		this.scBottomSplitContainer.Panel1.Controls.Add(this.gbNewButton);
		// 
		// scBottomSplitContainer.Panel2
		// 
		this.scBottomSplitContainer.Panel2.Controls.Add(this.lblPercentage);
		this.scBottomSplitContainer.Panel2.Controls.Add(this.lblDeviceCount);
		this.scBottomSplitContainer.Panel2.Controls.Add(this.gbLine);
		this.scBottomSplitContainer.Panel2.Controls.Add(this.btnTest);
		this.scBottomSplitContainer.Panel2.Controls.Add(this.btnTest2);
		this.scBottomSplitContainer.Panel2.Controls.Add(this.lblResults);
		this.scBottomSplitContainer.Panel2.Controls.Add(this.epbProgress);
		this.scBottomSplitContainer.Panel2.Controls.Add(this.pbLD);
		this.scBottomSplitContainer.Panel2.Controls.Add(this.pbHSTouch2);
		this.scBottomSplitContainer.Panel2.Controls.Add(this.pbHSTouch1);
		this.scBottomSplitContainer.Size = new System.Drawing.Size(1077, 660);
		this.scBottomSplitContainer.SplitterDistance = 603;
		this.scBottomSplitContainer.SplitterWidth = 1;
		this.scBottomSplitContainer.TabIndex = 0;
		// 
		// etcParameter
		// 
		this.etcParameter._DrawBorder = true;
		this.etcParameter._DrawBorderColor = System.Drawing.Color.DarkRed;
		this.etcParameter._DrawBorderType = UserControls2.EnhancedTabControl.EBorderType.DEFAULT;
		this.etcParameter._NonTabAreaColor = System.Drawing.Color.AliceBlue;
		this.etcParameter._SelectedFont = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.etcParameter._SelectedTabColor = System.Drawing.Color.Silver;
		this.etcParameter.Alignment = System.Windows.Forms.TabAlignment.Left;
		this.etcParameter.Controls.Add(this.tbTouch);
		this.etcParameter.Controls.Add(this.tbTouchUI);
		this.etcParameter.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed;
		this.etcParameter.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.etcParameter.Location = new System.Drawing.Point(4, 283);
		this.etcParameter.Multiline = true;
		this.etcParameter.Name = "etcParameter";
		this.etcParameter.Padding = new System.Drawing.Point(6, 4);
		this.etcParameter.SelectedIndex = 0;
		this.etcParameter.Size = new System.Drawing.Size(1053, 270);
		this.etcParameter.TabIndex = 52;
		this.etcParameter.SelectedIndexChanged += new System.EventHandler(this.etcParameter_SelectedIndexChanged);
		this.etcParameter.Selecting += new System.Windows.Forms.TabControlCancelEventHandler(etcParameter_Selecting);
		this.etcParameter.Deselecting += new System.Windows.Forms.TabControlCancelEventHandler(this.etcParameter_Deselecting);
		this.etcParameter.Validating += new System.ComponentModel.CancelEventHandler(this.etcParameter_Validating);
		// 
		// tbTouch
		// 
		this.tbTouch.BackColor = System.Drawing.Color.AliceBlue;
		this.tbTouch.Controls.Add(this.gbKeyLock);
		this.tbTouch.Controls.Add(this.gbImmunityParameter);
		this.tbTouch.Controls.Add(this.lblSelfTouchThresh);
		this.tbTouch.Controls.Add(this.cbDecimalPointEEPROMWritingIndicator);
		this.tbTouch.Controls.Add(this.lblSelfScanTime);
		this.tbTouch.Controls.Add(this.cbAutoSleep10Min);
		this.tbTouch.Controls.Add(this.lblMutTouchThresh);
		this.tbTouch.Controls.Add(this.lblMutScanTime);
		this.tbTouch.Controls.Add(this.etbMutScanTime);
		this.tbTouch.Controls.Add(this.etbSelfTouchThresh);
		this.tbTouch.Controls.Add(this.etbMutTouchThresh);
		this.tbTouch.Controls.Add(this.etbSelfScanTime);
		this.tbTouch.Location = new System.Drawing.Point(29, 4);
		this.tbTouch.Name = "tbTouch";
		this.tbTouch.Padding = new System.Windows.Forms.Padding(3);
		this.tbTouch.Size = new System.Drawing.Size(1020, 262);
		this.tbTouch.TabIndex = 0;
		this.tbTouch.Text = "Touch";
		// 
		// gbKeyLock
		// 
		this.gbKeyLock.BackColor = System.Drawing.Color.AliceBlue;
		this.gbKeyLock.Controls.Add(this.rbKeyLockDisabled);
		this.gbKeyLock.Controls.Add(this.rbKeyLockEnabled);
		this.gbKeyLock.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.gbKeyLock.Location = new System.Drawing.Point(6, 6);
		this.gbKeyLock.Name = "gbKeyLock";
		this.gbKeyLock.Size = new System.Drawing.Size(150, 67);
		this.gbKeyLock.TabIndex = 6;
		this.gbKeyLock.TabStop = false;
		this.gbKeyLock.Text = "KeyLock";
		// 
		// rbKeyLockDisabled
		// 
		this.rbKeyLockDisabled.AutoSize = true;
		this.rbKeyLockDisabled.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.rbKeyLockDisabled.Location = new System.Drawing.Point(7, 38);
		this.rbKeyLockDisabled.Name = "rbKeyLockDisabled";
		this.rbKeyLockDisabled.Size = new System.Drawing.Size(82, 19);
		this.rbKeyLockDisabled.TabIndex = 1;
		this.rbKeyLockDisabled.TabStop = true;
		this.rbKeyLockDisabled.Text = "Disabled";
		this.rbKeyLockDisabled.UseVisualStyleBackColor = true;
		this.rbKeyLockDisabled.CheckedChanged += new System.EventHandler(this.RbKeyLockDisabled_CheckedChanged);
		// 
		// rbKeyLockEnabled
		// 
		this.rbKeyLockEnabled.AutoSize = true;
		this.rbKeyLockEnabled.Checked = true;
		this.rbKeyLockEnabled.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.rbKeyLockEnabled.Location = new System.Drawing.Point(7, 16);
		this.rbKeyLockEnabled.Name = "rbKeyLockEnabled";
		this.rbKeyLockEnabled.Size = new System.Drawing.Size(78, 19);
		this.rbKeyLockEnabled.TabIndex = 0;
		this.rbKeyLockEnabled.TabStop = true;
		this.rbKeyLockEnabled.Text = "Enabled";
		this.rbKeyLockEnabled.UseVisualStyleBackColor = true;
		this.rbKeyLockEnabled.CheckedChanged += new System.EventHandler(this.RbKeyLockEnabled_CheckedChanged);
		// 
		// gbImmunityParameter
		// 
		this.gbImmunityParameter.Controls.Add(this.etbSelfTouchNoiseThreshBlock);
		this.gbImmunityParameter.Controls.Add(this.lblSelfTouchNoiseThresholdBlock);
		this.gbImmunityParameter.Controls.Add(this.etbSendKeyDelay);
		this.gbImmunityParameter.Controls.Add(this.etbSendKeyDelayHighNoise);
		this.gbImmunityParameter.Controls.Add(this.etbKeyDetectionDelay);
		this.gbImmunityParameter.Controls.Add(this.etbKeyHistory);
		this.gbImmunityParameter.Controls.Add(this.etbSelfTouchNoiseThreshLow);
		this.gbImmunityParameter.Controls.Add(this.etbSelfTouchNoiseThreshHigh);
		this.gbImmunityParameter.Controls.Add(this.lblSelfTouchNoiseThresholdHigh);
		this.gbImmunityParameter.Controls.Add(this.lblSelfTouchNoiseThresholdLow);
		this.gbImmunityParameter.Controls.Add(this.lblKeyHistory);
		this.gbImmunityParameter.Controls.Add(this.lblKeyDetectionDelay);
		this.gbImmunityParameter.Controls.Add(this.lblSendKeyDelay);
		this.gbImmunityParameter.Controls.Add(this.lblSendKeyDelayHighNoise);
		this.gbImmunityParameter.Enabled = false;
		this.gbImmunityParameter.Location = new System.Drawing.Point(10, 127);
		this.gbImmunityParameter.Name = "gbImmunityParameter";
		this.gbImmunityParameter.Size = new System.Drawing.Size(1007, 130);
		this.gbImmunityParameter.TabIndex = 57;
		this.gbImmunityParameter.TabStop = false;
		this.gbImmunityParameter.Text = "Immunity Parameter";
		// 
		// etbSelfTouchNoiseThreshBlock
		// 
		this.etbSelfTouchNoiseThreshBlock._AllowNegative = false;
		this.etbSelfTouchNoiseThreshBlock._BackColorError = System.Drawing.Color.OrangeRed;
		this.etbSelfTouchNoiseThreshBlock._BackColorNoError = System.Drawing.Color.White;
		this.etbSelfTouchNoiseThreshBlock._BinaryDigits = -1;
		this.etbSelfTouchNoiseThreshBlock._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
		this.etbSelfTouchNoiseThreshBlock._InputDataType = UserControls.EnhancedTextbox.enInputDataType.DECIMAL;
		this.etbSelfTouchNoiseThreshBlock._MaxLabelTitle = " ";
		this.etbSelfTouchNoiseThreshBlock._MaxValue = 255D;
		this.etbSelfTouchNoiseThreshBlock._MidLabelTitle = " ";
		this.etbSelfTouchNoiseThreshBlock._MinLabelTitle = " ";
		this.etbSelfTouchNoiseThreshBlock._MinValue = 0D;
		this.etbSelfTouchNoiseThreshBlock._NumericPrecision = 0;
		this.etbSelfTouchNoiseThreshBlock._TextDrawMode = UserControls.EnhancedLabel.TextDrawModeEnum.Normal;
		this.etbSelfTouchNoiseThreshBlock._TextValue = "80";
		this.etbSelfTouchNoiseThreshBlock._TimeSpanWrongKeyError = 250;
		this.etbSelfTouchNoiseThreshBlock._TrackbarBackColorError = System.Drawing.Color.AliceBlue;
		this.etbSelfTouchNoiseThreshBlock._TrackbarBackColorNoError = System.Drawing.Color.AliceBlue;
		this.etbSelfTouchNoiseThreshBlock.BackColor = System.Drawing.Color.AliceBlue;
		this.etbSelfTouchNoiseThreshBlock.Location = new System.Drawing.Point(852, 40);
		this.etbSelfTouchNoiseThreshBlock.Margin = new System.Windows.Forms.Padding(4);
		this.etbSelfTouchNoiseThreshBlock.MinimumSize = new System.Drawing.Size(72, 88);
		this.etbSelfTouchNoiseThreshBlock.Name = "etbSelfTouchNoiseThreshBlock";
		this.etbSelfTouchNoiseThreshBlock.ReadOnly = false;
		this.etbSelfTouchNoiseThreshBlock.Size = new System.Drawing.Size(125, 88);
		this.etbSelfTouchNoiseThreshBlock.TabIndex = 19;
		this.etbSelfTouchNoiseThreshBlock.TrackbarValue = 80;
		this.etbSelfTouchNoiseThreshBlock.ValidatingOnScroll = false;
		this.etbSelfTouchNoiseThreshBlock.EventValidUserInput += new UserControls.EnhancedTrackbar.EventValidUserInputEventHandler(this.EtbSelfTouchNoiseThreshBlock_EventValidUserInput);
		// 
		// lblSelfTouchNoiseThresholdBlock
		// 
		this.lblSelfTouchNoiseThresholdBlock.AutoSize = true;
		this.lblSelfTouchNoiseThresholdBlock.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.249999F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
		this.lblSelfTouchNoiseThresholdBlock.Location = new System.Drawing.Point(852, 22);
		this.lblSelfTouchNoiseThresholdBlock.Name = "lblSelfTouchNoiseThresholdBlock";
		this.lblSelfTouchNoiseThresholdBlock.Size = new System.Drawing.Size(149, 13);
		this.lblSelfTouchNoiseThresholdBlock.TabIndex = 61;
		this.lblSelfTouchNoiseThresholdBlock.Text = "SelfTouchNoiseThresh_Block";
		// 
		// etbSendKeyDelay
		// 
		this.etbSendKeyDelay._AllowNegative = false;
		this.etbSendKeyDelay._BackColorError = System.Drawing.Color.OrangeRed;
		this.etbSendKeyDelay._BackColorNoError = System.Drawing.Color.White;
		this.etbSendKeyDelay._BinaryDigits = -1;
		this.etbSendKeyDelay._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
		this.etbSendKeyDelay._InputDataType = UserControls.EnhancedTextbox.enInputDataType.DECIMAL;
		this.etbSendKeyDelay._MaxLabelTitle = " ";
		this.etbSendKeyDelay._MaxValue = 100D;
		this.etbSendKeyDelay._MidLabelTitle = " ";
		this.etbSendKeyDelay._MinLabelTitle = " ";
		this.etbSendKeyDelay._MinValue = 0D;
		this.etbSendKeyDelay._NumericPrecision = 0;
		this.etbSendKeyDelay._TextDrawMode = UserControls.EnhancedLabel.TextDrawModeEnum.Normal;
		this.etbSendKeyDelay._TextValue = "15";
		this.etbSendKeyDelay._TimeSpanWrongKeyError = 250;
		this.etbSendKeyDelay._TrackbarBackColorError = System.Drawing.Color.AliceBlue;
		this.etbSendKeyDelay._TrackbarBackColorNoError = System.Drawing.Color.AliceBlue;
		this.etbSendKeyDelay.BackColor = System.Drawing.Color.AliceBlue;
		this.etbSendKeyDelay.Location = new System.Drawing.Point(6, 40);
		this.etbSendKeyDelay.Margin = new System.Windows.Forms.Padding(4);
		this.etbSendKeyDelay.MinimumSize = new System.Drawing.Size(72, 88);
		this.etbSendKeyDelay.Name = "etbSendKeyDelay";
		this.etbSendKeyDelay.ReadOnly = false;
		this.etbSendKeyDelay.Size = new System.Drawing.Size(125, 88);
		this.etbSendKeyDelay.TabIndex = 13;
		this.etbSendKeyDelay.TrackbarValue = 15;
		this.etbSendKeyDelay.ValidatingOnScroll = false;
		this.etbSendKeyDelay.EventValidUserInput += new UserControls.EnhancedTrackbar.EventValidUserInputEventHandler(this.EtbSendKeyDelay_EventValidUserInput);
		// 
		// etbSendKeyDelayHighNoise
		// 
		this.etbSendKeyDelayHighNoise._AllowNegative = false;
		this.etbSendKeyDelayHighNoise._BackColorError = System.Drawing.Color.OrangeRed;
		this.etbSendKeyDelayHighNoise._BackColorNoError = System.Drawing.Color.White;
		this.etbSendKeyDelayHighNoise._BinaryDigits = -1;
		this.etbSendKeyDelayHighNoise._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
		this.etbSendKeyDelayHighNoise._InputDataType = UserControls.EnhancedTextbox.enInputDataType.DECIMAL;
		this.etbSendKeyDelayHighNoise._MaxLabelTitle = " ";
		this.etbSendKeyDelayHighNoise._MaxValue = 100D;
		this.etbSendKeyDelayHighNoise._MidLabelTitle = " ";
		this.etbSendKeyDelayHighNoise._MinLabelTitle = " ";
		this.etbSendKeyDelayHighNoise._MinValue = 0D;
		this.etbSendKeyDelayHighNoise._NumericPrecision = 0;
		this.etbSendKeyDelayHighNoise._TextDrawMode = UserControls.EnhancedLabel.TextDrawModeEnum.Normal;
		this.etbSendKeyDelayHighNoise._TextValue = "30";
		this.etbSendKeyDelayHighNoise._TimeSpanWrongKeyError = 250;
		this.etbSendKeyDelayHighNoise._TrackbarBackColorError = System.Drawing.Color.AliceBlue;
		this.etbSendKeyDelayHighNoise._TrackbarBackColorNoError = System.Drawing.Color.AliceBlue;
		this.etbSendKeyDelayHighNoise.BackColor = System.Drawing.Color.AliceBlue;
		this.etbSendKeyDelayHighNoise.Location = new System.Drawing.Point(147, 40);
		this.etbSendKeyDelayHighNoise.Margin = new System.Windows.Forms.Padding(4);
		this.etbSendKeyDelayHighNoise.MinimumSize = new System.Drawing.Size(72, 88);
		this.etbSendKeyDelayHighNoise.Name = "etbSendKeyDelayHighNoise";
		this.etbSendKeyDelayHighNoise.ReadOnly = false;
		this.etbSendKeyDelayHighNoise.Size = new System.Drawing.Size(125, 88);
		this.etbSendKeyDelayHighNoise.TabIndex = 14;
		this.etbSendKeyDelayHighNoise.TrackbarValue = C_MAX_NUMBER_OF_BUTTONS;
		this.etbSendKeyDelayHighNoise.ValidatingOnScroll = false;
		this.etbSendKeyDelayHighNoise.EventValidUserInput += new UserControls.EnhancedTrackbar.EventValidUserInputEventHandler(this.EtbSendKeyDelayHighNoise_EventValidUserInput);
		// 
		// etbKeyDetectionDelay
		// 
		this.etbKeyDetectionDelay._AllowNegative = false;
		this.etbKeyDetectionDelay._BackColorError = System.Drawing.Color.OrangeRed;
		this.etbKeyDetectionDelay._BackColorNoError = System.Drawing.Color.White;
		this.etbKeyDetectionDelay._BinaryDigits = -1;
		this.etbKeyDetectionDelay._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
		this.etbKeyDetectionDelay._InputDataType = UserControls.EnhancedTextbox.enInputDataType.DECIMAL;
		this.etbKeyDetectionDelay._MaxLabelTitle = " ";
		this.etbKeyDetectionDelay._MaxValue = 100D;
		this.etbKeyDetectionDelay._MidLabelTitle = " ";
		this.etbKeyDetectionDelay._MinLabelTitle = " ";
		this.etbKeyDetectionDelay._MinValue = 0D;
		this.etbKeyDetectionDelay._NumericPrecision = 0;
		this.etbKeyDetectionDelay._TextDrawMode = UserControls.EnhancedLabel.TextDrawModeEnum.Normal;
		this.etbKeyDetectionDelay._TextValue = "40";
		this.etbKeyDetectionDelay._TimeSpanWrongKeyError = 250;
		this.etbKeyDetectionDelay._TrackbarBackColorError = System.Drawing.Color.AliceBlue;
		this.etbKeyDetectionDelay._TrackbarBackColorNoError = System.Drawing.Color.AliceBlue;
		this.etbKeyDetectionDelay.BackColor = System.Drawing.Color.AliceBlue;
		this.etbKeyDetectionDelay.Location = new System.Drawing.Point(288, 40);
		this.etbKeyDetectionDelay.Margin = new System.Windows.Forms.Padding(4);
		this.etbKeyDetectionDelay.MinimumSize = new System.Drawing.Size(72, 88);
		this.etbKeyDetectionDelay.Name = "etbKeyDetectionDelay";
		this.etbKeyDetectionDelay.ReadOnly = false;
		this.etbKeyDetectionDelay.Size = new System.Drawing.Size(125, 88);
		this.etbKeyDetectionDelay.TabIndex = 15;
		this.etbKeyDetectionDelay.TrackbarValue = 40;
		this.etbKeyDetectionDelay.ValidatingOnScroll = false;
		this.etbKeyDetectionDelay.EventValidUserInput += new UserControls.EnhancedTrackbar.EventValidUserInputEventHandler(this.EtbKeyDetectionDelay_EventValidUserInput);
		// 
		// etbKeyHistory
		// 
		this.etbKeyHistory._AllowNegative = false;
		this.etbKeyHistory._BackColorError = System.Drawing.Color.OrangeRed;
		this.etbKeyHistory._BackColorNoError = System.Drawing.Color.White;
		this.etbKeyHistory._BinaryDigits = -1;
		this.etbKeyHistory._DisplayNumberType = UserControls.EnhancedTextbox.enNumberType.DECIMAL;
		this.etbKeyHistory._InputDataType = UserControls.EnhancedTextbox.enInputDataType.DECIMAL;
		this.etbKeyHistory._MaxLabelTitle = " ";
		this.etbKeyHistory._MaxValue = 100D;
		this.etbKeyHistory._MidLabelTitle = " ";
		this.etbKeyHistory._MinLabelTitle = " ";
	}
}
