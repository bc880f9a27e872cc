using System;
using System.ComponentModel;

namespace GarroVik.UserControls2
{
    /// <summary>
    /// The Enhanced Tab Control incorporates extended functionality
    /// of the standard tab control.
    /// Because of the effects of the inherited Owner Paint there
    /// is much work attached to redrawing the control at the right
    /// time. This adds overhead to the control since it actually paints
    /// a lot more times than it should have to.
    /// </summary>
    public class EnhancedTabControl : System.Windows.Forms.TabControl
    {
        #region Members
        #region Fields

        #region Colors

        /// <summary>
        /// Holds the color of the selected tab text.
        /// </summary>
        private System.Drawing.Color colSelectedTabTextColor = System.Drawing.Color.Blue;

        /// <summary>
        /// Holds the color of the selected tab.
        /// </summary>
        private System.Drawing.Color colSelectedTabColor = System.Drawing.Color.LightBlue;

        /// <summary>
        /// Holds the color of the non selected tab text.
        /// </summary>
        private System.Drawing.Color colNotSelectedTabTextColor = System.Drawing.Color.Black;

        /// <summary>
        /// Holds the color of the non selected tab.
        /// </summary>
        private System.Drawing.Color colNotSelectedTabColor = System.Drawing.Color.WhiteSmoke;

        /// <summary>
        /// Holds the color of the non tab area.
        /// </summary>
        private System.Drawing.Color colNonTabAreaColor = System.Drawing.Color.WhiteSmoke;
        #endregion Colors


        /// <summary>
        /// Dafaults to true, it will be true every time a control was added or
        /// removed from the TabPage and unset after optimizing the width of the
        /// tabs.
        /// </summary>
        private bool bPerformTabLayout = true;

        /// <summary>
        /// Holds the font that is used for the selected tab.
        /// </summary>
        private System.Drawing.Font oFontSelected= null;

        /// <summary>
        /// Holds the information if the border should be drawn.
        /// </summary>
        private bool bDrawBorder = false;

        /// <summary>
        /// Holds the border color.
        /// </summary>
        private System.Drawing.Color colDrawBorderColor = System.Drawing.Color.Gray;

        /// <summary>
        /// Defines how the border will be drawn.
        /// </summary>
        public enum EBorderType { DEFAULT = 0, FULL = 1, TAB = 2 }

        /// <summary>
        /// Holds the type of the border.
        /// </summary>
        private EBorderType oDrawBorderType = EBorderType.DEFAULT;

        /// <summary>
        /// Holds the information if the tab size should be improved.
        /// </summary>
        public bool _ImproveTabSize { get; set; } = true;
        #endregion Fields
        #endregion Members
        #region Constructor

        /// <summary>
        /// Derived Constructor to imporove tab layout.
        /// </summary>
        public EnhancedTabControl() : base()
        {
            // The selected font starts unset, so the control's current Font is used. Until a different font is
            // assigned to _SelectedFont, UpdateTextSize returns at once and no tab text is padded.
            this.oFontSelected = null;
            base.Layout += new System.Windows.Forms.LayoutEventHandler(this.EnhancedTabControl_Layout);
            base.ControlAdded += new System.Windows.Forms.ControlEventHandler(this.EnhancedTabControl_ControlAdded);
            base.ControlRemoved += new System.Windows.Forms.ControlEventHandler(this.EnhancedTabControl_ControlRemoved);
            base.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.TabControl_DrawItem);
            base.Invalidated += new System.Windows.Forms.InvalidateEventHandler(this.EnhancedTabControl_Invalidated);
            base.Selecting += new System.Windows.Forms.TabControlCancelEventHandler(EnhancedTabControl_Selecting);
            InitializeComponent();
            // OwnerDrawFixed makes the base raise DrawItem once per tab. TabControl_DrawItem
            // answers each call with the same tab, background and border drawing that OnPaint does
            // for all tabs.
            this.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed;
            this.SetStyle(System.Windows.Forms.ControlStyles.OptimizedDoubleBuffer, true);
            if (DesignMode)
            {
                SetStyle(System.Windows.Forms.ControlStyles.UserPaint, false);
            }
            else
            {
                // With UserPaint on, WM_PAINT goes to OnPaint, which draws every tab, the area
                // around them and the border itself.
                SetStyle(System.Windows.Forms.ControlStyles.UserPaint, true);
            }
            // AllPaintingInWmPaint skips the separate background erase, and the double-buffer
            // styles paint off-screen. Together they keep the many repeated redraws of this
            // control from flickering.
            SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(System.Windows.Forms.ControlStyles.DoubleBuffer, true);
            // The background region and the border rectangles are computed from Bounds, so any
            // size change needs a full repaint.
            SetStyle(System.Windows.Forms.ControlStyles.ResizeRedraw, true);
            SetStyle(System.Windows.Forms.ControlStyles.SupportsTransparentBackColor, true);
        }
        #endregion Constructors

        #region Destructor
        /// <summary>
        /// The finalizer passes false. That skips disposing the child controls and only marks the
        /// instance disposed before calling the base.
        /// </summary>
        ~EnhancedTabControl()
        {
            Dispose(false);
        }
        #endregion Destructor

        #region Standard Control Routines

        /// <summary>
        /// Dispose inherited Tab control.
        /// </summary>
        public new void Dispose()
        {
            // This hides Component.Dispose rather than overriding it, so it runs only when called
            // through an EnhancedTabControl reference. Calls through IDisposable or Control go to
            // the base Dispose, which also calls Dispose(true).
            System.GC.SuppressFinalize(this);

            Dispose(true);
        }

        #region Dispose
        private bool bDisposed = false;
        /// <summary>
        /// bDisposed stops a second pass from disposing the child controls again. The finally block
        /// still forwards every call to the base, even when a child's Dispose throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (!bDisposed)
                {
                    if (components != null)
                    {
                        if (disposing)
                        {
                            foreach (System.Windows.Forms.Control objControl in base.Controls)
                            {
                                if (objControl != null)
                                {
                                    objControl.Dispose();
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                bDisposed = true;
                base.Dispose(disposing);
            }
        }
        #endregion

        #endregion


        #region User Properties
        #region SelectedFont
        /// <summary>
        /// Font of the selected tab.
        /// </summary>
        [Category("UserDefined Settings"), Description("Font of selected tab."), DefaultValue(typeof(System.Drawing.Font), null)]
        public System.Drawing.Font _SelectedFont
        {
            get
            {
                return this.oFontSelected ?? base.Font;
            }
            set
            {
                // Null falls back to the control's own Font, so a set never leaves the selected
                // font null.
                if (value != null)
                {
                    this.oFontSelected = value;
                }
                else
                {
                    this.oFontSelected = base.Font;
                }
                Invalidate();
            }
        }
        #endregion

        #region DrawBorder
        /// <summary>
        /// Flag if the border of the control and the tabs should be drawn.
        /// </summary>
        [Category("UserDefined Settings"), Description("Draws border around the control and tabs."), DefaultValue(typeof(bool), "False")]
        public bool _DrawBorder
        {
            get
            {
                return this.bDrawBorder;
            }
            set
            {
                this.bDrawBorder = value;
                Invalidate();
            }
        }
        #endregion

        #region DrawBorderType
        /// <summary>
        /// Border type: (1) Full Tabs and Control or (2) Tabs only
        /// </summary>
        [Category("UserDefined Settings"), Description("Border type for control and tabs."), DefaultValue(typeof(EBorderType), "DEFAULT")]
        public EBorderType _DrawBorderType
        {
            get
            {
                return this.oDrawBorderType;
            }
            set
            {
                this.oDrawBorderType = value;

                // The border type only changes the picture while a border is drawn, so the repaint
                // is skipped otherwise.
                if (_DrawBorder)
                {
                    Invalidate();
                }
            }
        }
        #endregion

        #region DrawBorderColor
        /// <summary>
        /// Color of the border.
        /// </summary>
        [Category("UserDefined Settings"), Description("Border Color."), DefaultValue(typeof(System.Drawing.Color), "Gray")]
        public System.Drawing.Color _DrawBorderColor
        {
            get
            {
                return this.colDrawBorderColor;
            }
            set
            {
                this.colDrawBorderColor = value;
                Invalidate();
            }
        }
        #endregion

        #region SelectedTabColor
        /// <summary>
        /// Property for the color of the selected tab.
        /// </summary>
        [Category("UserDefined Settings"), Description("Color of selected tab."), DefaultValue(typeof(System.Drawing.Color), "LightBlue")]
        public System.Drawing.Color _SelectedTabColor
        {
            get
            {
                return this.colSelectedTabColor;
            }
            set
            {
                this.colSelectedTabColor = value;
                Invalidate();
            }
        }
        #endregion

        #region SelectedTabTextColor
        /// <summary>
        /// Property for the text color of the selected tab.
        /// </summary>
        [Category("UserDefined Settings"), Description("Text color of selected tab."), DefaultValue(typeof(System.Drawing.Color),"Blue")]
        public System.Drawing.Color _SelectedTabTextColor
        {
            get
            {
                return this.colSelectedTabTextColor;
            }
            set
            {
                this.colSelectedTabTextColor = value;
                Invalidate();
            }
        }
        #endregion

        #region NotSelectedTabColor
        /// <summary>
        /// Property for the non selected tab color.
        /// </summary>
        [Category("UserDefined Settings"), Description("Color of non-selected tabs."), DefaultValue(typeof(System.Drawing.Color), "WhiteSmoke")]
        public System.Drawing.Color _NotSelectedTabColor
        {
            get
            {
                return this.colNotSelectedTabColor;
            }
            set
            {
                this.colNotSelectedTabColor = value;
                Invalidate();
            }
        }
        #endregion

        #region NotSelectedTabTextColor
        /// <summary>
        /// Property for the text color of non selected tabs.
        /// </summary>
        [Category("UserDefined Settings"), Description("Text color of non-selected tabs."), DefaultValue(typeof(System.Drawing.Color), "Black")]
        public System.Drawing.Color _NotSelectedTabTextColor
        {
            get
            {
                return this.colNotSelectedTabTextColor;
            }
            set
            {
                this.colNotSelectedTabTextColor = value;
                Invalidate();
            }
        }
        #endregion

        #region NonTabAreaColor
        /// <summary>
        /// Property for the color of the non tab area.
        /// </summary>
        [Category("UserDefined Settings"), Description("Color of non-tab area."), DefaultValue(typeof(System.Drawing.Color), "WhiteSmoke")]
        public System.Drawing.Color _NonTabAreaColor
        {
            get
            {
                return this.colNonTabAreaColor;
            }
            set
            {
                this.colNonTabAreaColor = value;
                Invalidate();
            }
        }
        #endregion

        #endregion User Properties

        #region Event Handlers

        /// <summary>
        /// Overriding the OnControlAdded event.
        /// </summary>
        /// <param name="e">A ControlEventArgs.</param>
        protected override void OnControlAdded(System.Windows.Forms.ControlEventArgs e)
        {
            base.OnControlAdded(e);
        }

        /// <summary>
        /// Invalidates the control.
        /// </summary>
        /// <param name="sender">The object that invoked the routine.</param>
        /// <param name="e">An EventArgs</param>
        private void InvalidateMe(object sender, System.EventArgs e)
        {
            Invalidate(false);
        }

        /// <summary>
        /// Triggers the optimize tab layout routine when the layout
        /// event was fired.
        /// </summary>
        /// <param name="sender">The sender of the object.</param>
        /// <param name="e">The event information.</param>
        private void EnhancedTabControl_Layout(object sender, System.Windows.Forms.LayoutEventArgs e)
        {
            // In Fixed size mode each tab gets an equal share of the width, less 2 px. For
            // example, a 400 px wide control with 3 pages gives Round(133.33 - 2) = 131 px per
            // tab. This runs after each page add or remove, and on each resize.
            if ((bPerformTabLayout == true || e.AffectedProperty == "Bounds") && (this.SizeMode == System.Windows.Forms.TabSizeMode.Fixed))
            {
                try
                {
                    this.ItemSize = new System.Drawing.Size((int)System.Math.Round(((double)this.Width / (double)(this.Controls.Count)) - 2), this.ItemSize.Height);
                    // The flag is cleared only after the new size is accepted. An exception from
                    // the resize is swallowed and leaves the flag set, so the next Layout tries
                    // again.
                    this.bPerformTabLayout = false;
                }
                catch { };
            }
            // Outside Fixed mode nothing clears the flag, so every Layout pass also re-pads the
            // header texts.
            if (bPerformTabLayout == true)
            {
                UpdateTextSize();
            }
        }

        /// <summary>
        /// Triggers the optimize tab layout routine when a control is
        /// added or removed.
        /// </summary>
        /// <param name="sender">The sender of the object.</param>
        /// <param name="e">The event information.</param>
        private void EnhancedTabControl_ControlAdded(object sender, System.Windows.Forms.ControlEventArgs e)
        {
            // Adding a page changes the share each fixed tab gets, so the widths are recomputed on
            // the next Layout.
            this.bPerformTabLayout = true;
        }

        /// <summary>
        /// Triggers the optimize tab layout routine when a control is
        /// added or removed.
        /// </summary>
        /// <param name="sender">The sender of the object.</param>
        /// <param name="e">The event information.</param>
        private void EnhancedTabControl_ControlRemoved(object sender, System.Windows.Forms.ControlEventArgs e)
        {
            // Same as for an added page: the next Layout recomputes the fixed tab widths for the
            // new page count.
            this.bPerformTabLayout = true;
        }
        #endregion Event Handlers

        #region Supporting Routines
        /// <summary>
        /// Drawing the the empty space of the control.
        /// </summary>
        /// <param name="g">The graphics object of the control.</param>
        private void DrawBackground(System.Drawing.Graphics g)
        {
            //  Get the control rectangle
            System.Drawing.Rectangle oRectTabPage = this.Bounds;
            // The region starts as the whole control area in local coordinates. The tab header
            // rectangles are then cut out, so the fill never paints over the tabs.
            int iOffset = 1; //  1px excluded the border and the background behind.
            oRectTabPage.X = iOffset;
            oRectTabPage.Y = 0;
            oRectTabPage.Width -= iOffset;
            oRectTabPage.Height += 2;   // Because of the fact that (possibly) the edge at the bottom is invisible.

            //  Get a matrix of the rectangle.
            System.Drawing.Region oRegion = new System.Drawing.Region(oRectTabPage);

            //  Apply the bounds of the existing TabPages.
            foreach (System.Windows.Forms.TabPage objTabPage in this.TabPages)
            {
                System.Drawing.Rectangle oRectTab = GetTabRect(this.TabPages.IndexOf(objTabPage));
                // Xor removes each header rectangle lying inside the region. This is why the tabs
                // can be drawn before the background without being covered.
                oRegion.Xor(oRectTab);
            }

            //  Draws the region.
            System.Drawing.SolidBrush oSolidBrush = new System.Drawing.SolidBrush(this._NonTabAreaColor);
            g.FillRegion(oSolidBrush, oRegion);
            oSolidBrush.Dispose();
            oRegion.Dispose();
        }

        /// <summary>
        /// Draws the border in respect of the border type.
        /// </summary>
        /// <param name="g">The graphics object of the control.</param>
        /// <param name="intTabsWidth">The width of all tabs.</param>
        /// <param name="intTabHeight">The height of the tabs.</param>
        private void DrawBorder(System.Drawing.Graphics g, int intTabsWidth, int intTabHeight)
        {
            if (_DrawBorder == true)
            {
                System.Drawing.Pen BorderPen1 = new System.Drawing.Pen(colDrawBorderColor, 1);

                // Draw the border around the tabs.
                g.DrawRectangle(BorderPen1, new System.Drawing.Rectangle(GetTabRect(0).X, GetTabRect(0).Y, intTabsWidth, intTabHeight - 1));

                // If the border type should be around the full tab control.
                if (_DrawBorderType == EBorderType.FULL)
                {
                    // A 1 px DrawRectangle covers width + 1 pixels, so an inset of 2 and a width
                    // minus 5 keep both edges inside. For a 200 px wide control the frame spans
                    // pixels 2 to 197.
                    g.DrawRectangle(BorderPen1, new System.Drawing.Rectangle(2, 2, Bounds.Width - 5, Bounds.Height - 5));
                }
                else if (_DrawBorderType == EBorderType.DEFAULT)
                {
                    // TAB reaches neither branch and gets only the tab strip frame. DEFAULT frames
                    // only the page area: it starts from the full inset frame and shrinks it on
                    // the side where the tabs sit, using the first tab as the strip's thickness.
                    int alx = 2;
                    int aty = 2;
                    int wPlus = Bounds.Width - 5;
                    int hPlus = Bounds.Height - 5;

                    switch (base.Alignment)
                    {
                        case System.Windows.Forms.TabAlignment.Top:
                            // For Top, the frame starts right below the first tab and its height
                            // loses the tab height minus 2 px.
                            aty = GetTabRect(0).Y + GetTabRect(0).Height;
                            hPlus -= (GetTabRect(0).Height - 2);
                            break;
                        case System.Windows.Forms.TabAlignment.Bottom:
                            hPlus -= GetTabRect(0).Height;
                            break;
                        case System.Windows.Forms.TabAlignment.Left:
                            alx = GetTabRect(0).X + GetTabRect(0).Width;
                            wPlus -= GetTabRect(0).Width;
                            break;
                        case System.Windows.Forms.TabAlignment.Right:
                            wPlus = Bounds.Width - 5 - GetTabRect(0).Width;
                            break;
                    }
                    g.DrawRectangle(BorderPen1, new System.Drawing.Rectangle(alx, aty, wPlus, hPlus));
                }
                BorderPen1.Dispose();
            }
        }
        #endregion Supporting Routines

        #region Physical Sheeting & Custom Painting

        /// <summary>
        /// Executes the standard paint event.
        /// </summary>
        /// <param name="e">Standard pain event.</param>
        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            // Nothing is drawn while hidden. The next paint after the control becomes visible
            // draws everything.
            if (!this.Visible)
            {
                //  Return if the control should not be visible at the moment.
                return;
            }
            // Any exception in this pass is swallowed, leaving whatever was drawn so far; the next
            // paint starts again from scratch.
            try
            {
                // Is there at least one TabPage?
                if (this.TabPages.Count > 0)
                {

                    // Get the graphics object
                    System.Drawing.Graphics g = e.Graphics;

                    //  Get data of the tab control to draw the border later.
                    int iTabsWidth, iTabHeight;
                    // The first tab's size is the starting value. For Top/Bottom only the width is
                    // replaced by a sum and the height stays one tab high; for Left/Right it is
                    // the reverse.
                    iTabsWidth = GetTabRect(0).Width; //  Take the initial value.
                    iTabHeight = GetTabRect(0).Height;

                    // Loop through each tab control and paint it.
                    for (int i = 0; i <= (this.TabPages.Count - 1); i++)
                    {
                        // Order matters. Tabs come first, then the background region that excludes
                        // the header rectangles, and the border last so nothing covers it.
                        this.DrawTab(e.Graphics, this.TabPages[i], i);
                    }

                    //  Get the width and height of the tab control.
                    if ((this.Alignment == System.Windows.Forms.TabAlignment.Top) | (this.Alignment == System.Windows.Forms.TabAlignment.Bottom))
                    {
                        // The strip length is the sum of all header widths; for example, tabs of
                        // 80, 95 and 80 px give 255 px.
                        iTabsWidth = 0;
                        foreach (System.Windows.Forms.TabPage objTabPage in this.TabPages)
                        {
                            iTabsWidth += GetTabRect(this.TabPages.IndexOf(objTabPage)).Width;
                        }
                    }
                    else
                    {
                        iTabHeight = 0;
                        foreach (System.Windows.Forms.TabPage objTabPage in this.TabPages)
                        {
                            iTabHeight += GetTabRect(this.TabPages.IndexOf(objTabPage)).Height;
                        }
                    }

                    //  Draw the background of the tab control.
                    DrawBackground(g);

                    //  Draw the border over the tabs and the control.
                    DrawBorder(g, iTabsWidth, iTabHeight);

                }
            }
            catch (System.Exception)
            {
                // ignore everything and continue
            }
        }

        /// <summary>
        /// Draws a tab.
        /// </summary>
        /// <param name="g">Graphics object.</param>
        /// <param name="tabPage">The tab page object.</param>
        /// <param name="nIndex">The Index.</param>
        private void DrawTab(System.Drawing.Graphics g, System.Windows.Forms.TabPage tabPage, int nIndex)
        {
            if (!this.Visible)
            {
                //  Return if the control should not be visible at the moment.
                return;
            }
            try
            {
                System.Drawing.Brush brush; // Holds the brush object.
                System.Drawing.Color col;   // Holds a temporary color.
                System.Drawing.Color colText;   // Holds a temporary color for the text.
                // A string format...  Not much used in here
                System.Drawing.StringFormat stringFormat = new System.Drawing.StringFormat();
                // Non-selected tabs always use the control's Font; only the selected tab may use
                // the selected font.
                System.Drawing.Font fontTab = this.Font; // Holds a font object.
                // The bounding rectangle around the text.
                System.Drawing.RectangleF boundingRect = new System.Drawing.RectangleF(tabPage.Bounds.X, tabPage.Bounds.Y + 2, tabPage.Bounds.Width, tabPage.Bounds.Height - 2);

                // The text from the page.
                string strTitle = tabPage.Text;

                // Determine the colors of the tabs
                if (this.SelectedIndex == nIndex)
                {
                    //--- Selected
                    col = this._SelectedTabColor;
                    colText = this._SelectedTabTextColor;
                    if (this.oFontSelected == null)
                    {
                        fontTab = this.Font;
                    }
                    else
                    {
                        fontTab = this.oFontSelected;
                    }
                }
                else
                {
                    //--- Non Selected
                    col = this._NotSelectedTabColor;
                    colText = this._NotSelectedTabTextColor;
                    fontTab = this.Font;
                }

                // Set up the brush for the background color
                brush = new System.Drawing.SolidBrush(col);
                if (nIndex == 0)
                {
                    // Fill a bounding rect around the tabs so there are no white pixel
                    // between the tabs and the control border.
                    g.FillRectangle(brush, tabPage.Bounds);
                }

                // Set up the brush for the text color
                brush.Dispose();
                brush = new System.Drawing.SolidBrush(colText);

                //
                // Set up the text formatting depending on Tab Alignment
                // -------------------------------------------------------------------------
                if (this.Alignment == System.Windows.Forms.TabAlignment.Left | this.Alignment == System.Windows.Forms.TabAlignment.Right)
                {
                    // For some reason trying to draw a text that is larger than the surface
                    // causes an exception, so we need to check the size before drawing the text.
                    if (this.GetTabRect(nIndex).Width > 0)
                    {
                        if (this.GetTabRect(nIndex).Height > 0)
                        {
                            // DirectionVertical lays the text top to bottom. The 180 degree turn
                            // below makes it read bottom to top.
                            stringFormat.FormatFlags = System.Drawing.StringFormatFlags.DirectionVertical;
                            stringFormat.Alignment = System.Drawing.StringAlignment.Center;
                            stringFormat.LineAlignment = System.Drawing.StringAlignment.Center;
                            stringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;


                            // Draw the text to a bitmap instead of drawing directly to the
                            // graphics object of the control. There is a bug in the GDI+
                            // string aligment routines in windows.forms.
                            // By drawing to a bitmap first we get a bitmap and don't have
                            // to set the aligment (other than transparent color aligment) no
                            // matter what the color is.
                            System.Drawing.Bitmap bm = new System.Drawing.Bitmap(this.GetTabRect(nIndex).Width, this.GetTabRect(nIndex).Height);
                            System.Drawing.Graphics gr = System.Drawing.Graphics.FromImage(bm);

                            // Fill the background of the bitmap.
                            gr.Clear(col);
                            // Set ClearType - works remarkably well when drawing vertical text.
                            gr.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;

                            // Text longer than the header is cut with an ellipsis inside the
                            // bitmap's bounds instead of spilling onto the next tab.
                            gr.DrawString(strTitle, fontTab, brush, new System.Drawing.Rectangle(0, 0, bm.Width, bm.Height), stringFormat);

                            // rotate the bitmap 180 degrees.
                            bm.RotateFlip(System.Drawing.RotateFlipType.Rotate180FlipNone);

                            // Draw the bitmap to the graphics surface at the correct location
                            g.DrawImage(bm, new System.Drawing.Point(this.GetTabRect(nIndex).X, this.GetTabRect(nIndex).Y));
                            gr.Dispose();
                            bm.Dispose();
                        }
                    }
                }
                else
                {
                    // For some reason trying to draw a text that is larger than the surface
                    // causes an exception, so we need to check the size before drawing the text.
                    if (this.GetTabRect(nIndex).Width > 0)
                    {
                        if (this.GetTabRect(nIndex).Height > 0)
                        {
                            stringFormat.Alignment = System.Drawing.StringAlignment.Center;
                            stringFormat.LineAlignment = System.Drawing.StringAlignment.Center;
                            stringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;


                            // Draw the text to a bitmap instead of drawing directly to the
                            // graphics object of the control. There is a bug in the GDI+
                            // string aligment routines in windows.forms.
                            // By drawing to a bitmap first we get a bitmap and don't have
                            // to set the aligment (other than transparent color aligment) no
                            // matter what the color is.
                            System.Drawing.Bitmap bm = new System.Drawing.Bitmap(this.GetTabRect(nIndex).Width, this.GetTabRect(nIndex).Height);
                            System.Drawing.Graphics gr = System.Drawing.Graphics.FromImage(bm);

                            // Fill the background of the bitmap.
                            gr.Clear(col);
                            // Set ClearType rendering for the text.
                            gr.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;

                            gr.DrawString(strTitle, fontTab, brush, new System.Drawing.Rectangle(0, 0, bm.Width, bm.Height), stringFormat);

                            // Draw the bitmap to the graphics surface at the correct location
                            g.DrawImage(bm, new System.Drawing.Point(this.GetTabRect(nIndex).X, this.GetTabRect(nIndex).Y));
                            gr.Dispose();
                            bm.Dispose();
                        }
                    }
                }
                brush.Dispose();
                stringFormat.Dispose();
            }
            catch (System.Exception)
            {
                // ignore everything and continue
            }
        }

        /// <summary>
        /// Paints the control.
        /// </summary>
        /// <param name="sender">The object which sends the event.</param>
        /// <param name="e">The EventArgs.</param>
        private void TabControl_DrawItem(object sender, System.Windows.Forms.DrawItemEventArgs e)
        {
            // UpdateTextSize sets this flag while it rewrites the tab texts. Item drawing is
            // dropped meanwhile, so no header is drawn from a half-updated set of texts.
            if (bPreventGUIUpdate)
            {
                return;
            }
            System.Drawing.Graphics g = e.Graphics;
            // This handler is attached only to this control's own DrawItem, so sender is this
            // control.
            System.Windows.Forms.TabControl tc = (System.Windows.Forms.TabControl)sender;
            System.Windows.Forms.TabPage thisTab = this.TabPages[e.Index];

            // Each DrawItem call also redraws the whole background and border. With n tabs they
            // are drawn n times per repaint, which is the overhead the class summary mentions.
            this.DrawTab(g, thisTab, e.Index);

            //  Get data of the tab control to draw the border later.
            int iTabsWidth, iTabHeight;
            iTabsWidth = tc.GetTabRect(0).Width; //  Take the initial value.
            iTabHeight = tc.GetTabRect(0).Height;

            //  Get the width and height of the tab control.
            if ((this.Alignment == System.Windows.Forms.TabAlignment.Top) | (this.Alignment == System.Windows.Forms.TabAlignment.Bottom))
            {
                iTabsWidth = 0;
                foreach (System.Windows.Forms.TabPage objTabPage in tc.TabPages)
                {
                    iTabsWidth += tc.GetTabRect(tc.TabPages.IndexOf(objTabPage)).Width;
                }
            }
            else
            {
                iTabHeight = 0;
                foreach (System.Windows.Forms.TabPage objTabPage in tc.TabPages)
                {
                    iTabHeight += tc.GetTabRect(tc.TabPages.IndexOf(objTabPage)).Height;
                }
            }

            //  Draw the background in the tab control.
            DrawBackground(g);

            //  Draw the border around the tabs and the control.
            DrawBorder(g, iTabsWidth, iTabHeight);
        }
        #endregion Physical Sheeting & Custom Painting

        #region Selected Font Size Updates
        /// <summary>
        /// Updates the size of the text that is shown on the tab according
        /// to the font size of TabPage.Font and the selected font property.
        /// 
        /// This needs to be done to ensure that the tab header has sufficient
        /// space when the larger font is used.
        /// The idea is to increase the number of spaces that are present
        /// between quotes at the TabPage.Text = " " string in order to show the
        /// complete header text.
        /// </summary>
        private void UpdateTextSize()
        {
            UpdateTextSize(this.SelectedIndex);
        }

        private void UpdateTextSize(int iSelectedIndex)
        {
            if (DesignMode)
            {
                return;
            }
            // Font.Equals compares the font's properties, so a separate but equal Font instance
            // also counts as no difference and nothing is padded.
            if (oFontSelected == null || this.Font.Equals(oFontSelected))
            {
                return;
            }
            // The flag is set for the whole loop and reset in finally, so an exception while
            // measuring still re-enables drawing.
            bPreventGUIUpdate = true;
            try
            {
                for (int i = 0; i <= (this.TabPages.Count - 1); i++)
                {
                    // Trailing spaces are stripped before measuring so that repeated calls don't
                    // pile up padding. A page text that really ends in spaces loses them.
                    string sText = TabPages[i].Text.TrimEnd(' ');
                    if (iSelectedIndex == i)
                    {
                        // Target width: the unpadded text measured in the selected font, which is
                        // what the header must fit.
                        int textWidth = System.Windows.Forms.TextRenderer.MeasureText(sText, oFontSelected).Width;
                        System.Drawing.Font font = base.Font;
                        // With _ImproveTabSize off, the padding is measured in the base Font,
                        // which sizes the header. With it on, it is measured in the selected font
                        // itself, so spaces are added only until the text exceeds its own unpadded
                        // width.
                        if (_ImproveTabSize == true)
                        {
                            font = oFontSelected;
                        }
                        string updateText = sText;
                        //  Till the tab header has the same size as with the selected tab...
                        // Mono measures without trailing spaces: padding stops once a space adds no width.
                        while (System.Windows.Forms.TextRenderer.MeasureText(updateText, font).Width <= textWidth
                               && System.Windows.Forms.TextRenderer.MeasureText(updateText + " ", font).Width > System.Windows.Forms.TextRenderer.MeasureText(updateText, font).Width)
                        {
                            //  Append more spaces.
                            updateText = updateText.PadRight(updateText.Length + 1, ' ');
                        }
                        // Example with _ImproveTabSize off: "Data" is 40 px in the selected font
                        // and 34 px in the base font, with 3 px spaces. Widths 37, 40 and 43
                        // follow, so three spaces are appended; the loop stops only once the width
                        // is strictly greater.
                        TabPages[i].Text = updateText;
                    }
                    else
                    {
                        // Every other tab is trimmed back, so only the currently selected tab
                        // carries padding.
                        TabPages[i].Text = TabPages[i].Text.TrimEnd(' ');
                    }
                }
            }
            finally { bPreventGUIUpdate = false; }
        }

        /// <summary>
        /// Updating the text size of the tab header.
        /// </summary>
        /// <param name="sender">The object which sends the event.</param>
        /// <param name="e">The EventArgs.</param>
        private void EnhancedTabControl_Invalidated(object sender, System.Windows.Forms.InvalidateEventArgs e)
        {
            // Every invalidation re-runs the padding pass, including those from each property
            // setter.
            UpdateTextSize();
        }

        /// <summary>
        /// Updates the tab header when a different page is selected,
        /// this must be called in Selecting event because in Selected
        /// event the selection already happened and the resizing of the
        /// tab header obviously too late.
        /// </summary>
        /// <param name="sender">The object which sends the event.</param>
        /// <param name="e">The EventArgs.</param>
        private void EnhancedTabControl_Selecting(object sender, System.Windows.Forms.TabControlCancelEventArgs e)
        {
            UpdateTextSize(e.TabPageIndex);
        }

        #endregion Selected Font Size Updates

        #region Component Related Routines

        #region Component Designer generated code

        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary> 
        /// Required method for the designer 
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // TabControl
            // 
            this.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed;
            this.ResumeLayout(false);

        }
        #endregion Component Designer generated code
        #endregion Component Related Routines

        // Use Prevent GUI flag to prevent the control from updating during its own work.
        private bool bPreventGUIUpdate;
    }
}
