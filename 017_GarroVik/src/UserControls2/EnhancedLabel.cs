using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace GarroVik.UserControls2
{
	/// <summary>
	/// Advanced class of label with several additional features:
	///		- text draw mode normal / left (to 90 degrees) / right (to 270 degrees)
	///		- border style (inherit from Border3DStyle enumerator)
	///		- gradient
	///		- etc.
	/// It's changefull for text aligment => only this possibility:
	///		ContentAlignment.TopCenter, ContentAlignment.TopLeft, ContentAlignment.TopRight
	///		ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
	///		ContentAlignment.BottomCenter, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
	/// </summary>
	public class EnhancedLabel : Label
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		#region Protected Variables
			// Colors for gradients
		protected Color		colColorOne = Color.White;
		protected Color		colColorTwo = Color.Orange;

			// Gradient mode - horizontal / vertical / horizontal two lines / vertical two lines
		public enum GradientModeEnum
		{
			Horizontal, 
			Vertical,
			HorizontalCenter,
			VerticalCenter,
			HorizontalTwoLines,
			VerticalTwoLines,
			ForwardDiagonal,
			BackwardDiagonal
		}
		/// <summary>
		/// The default pattern is HorizontalCenter: edges in colour one, colour two in the middle.
		/// </summary>
		protected GradientModeEnum oGradientMode = GradientModeEnum.HorizontalCenter;

			// Linear gradient mode
		protected LinearGradientMode lgm;
			
			// Border style (inherited from Border3DStyle enumerator)
		protected Border3DStyle		b3dstyle = Border3DStyle.Bump;

			// text draw mode (normal / left / right)
		public enum TextDrawModeEnum
		{
			Normal,
			Left,
			Right
		}
		protected TextDrawModeEnum		oTextDrawMode;

			// Private variables
		private bool	bAutoSize;
		#endregion
		#region Constructor
		/// <summary>
		/// Initializes a new instance of the <see cref="EnhancedLabel"/> class.
		/// </summary>
		public EnhancedLabel() 
		{
			// User painting with double buffering draws background and text in one buffered pass,
			// so the gradient and the text do not flicker separately.
			this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			this.SetStyle(ControlStyles.UserPaint, true);
			this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
		}
		#endregion

		#region Public property - gradient color one
		/// <summary>
		/// First color for gradient 
		/// </summary>
		/// <value>The color of the gradient one.</value>
		[Category("UserDefined Settings"),
		Description("First color - transparent color disables color effect"),
		DefaultValue(typeof(Color), "White")]
		public Color _GradientColorOne 
		{
			get 
			{
				return this.colColorOne;
			}
			set 
			{
				this.colColorOne = value;
				// Every appearance setter invalidates, so a change shows on the next paint.
				this.Invalidate();
			}
		}
		#endregion
		#region Public property - gradient color two
		/// <summary>
		/// Gets or sets the color of the gradient two.
		/// </summary>
		/// <value>The color of the gradient two.</value>
		[Category("UserDefined Settings"),
		Description("Second color - transparent color disables color effect"),
		DefaultValue(typeof(Color), "Orange")]
		public Color _GradientColorTwo
		{
			get 
			{
				return this.colColorTwo;
			}
			set 
			{
				this.colColorTwo = value;
				this.Invalidate();
			}
		}
		#endregion
		#region Public property - Gradient mode
		/// <summary>
		/// Gets or sets the gradient mode.
		/// </summary>
		/// <value>The gradient mode.</value>
		[Category("UserDefined Settings"),
		Description("Gradient Mode"),
		DefaultValue(typeof(LinearGradientMode), "ForwardDiagonal")]
		public GradientModeEnum _GradientMode 
		{
			get 
			{
				return this.oGradientMode;
			}
			set 
			{
				this.oGradientMode = value;
				this.Invalidate();
			}
		}
		#endregion
		#region Public property - Border 3D Style
		/// <summary>
		/// Gets or sets the border style3 D.
		/// </summary>
		/// <value>The border style3 D.</value>
		[Category("UserDefined Settings"),
		Description("BorderStyle"),
		DefaultValue(typeof(Border3DStyle), "Bump")]
		public Border3DStyle _BorderStyle3D
		{
			get 
			{
				return this.b3dstyle;
			}
			set 
			{
				this.b3dstyle = value;
				this.Invalidate();
			}
		}
		#endregion
		#region Public property - text draw mode
		/// <summary>
		/// Gets or sets the text draw mode.
		/// </summary>
		/// <value>The text draw mode.</value>
		[Category("UserDefined Settings"),
		Description("Text Draw Mode"),
		DefaultValue(typeof(TextDrawModeEnum), "Normal")]
		public TextDrawModeEnum _TextDrawMode 
		{
			get 
			{
				return this.oTextDrawMode;
			}
			set 
			{
				this.oTextDrawMode = value;
				this.Invalidate();
			}
		}
		#endregion
		#region Public property - background color and its derivation - hide below

		/// <summary>
		/// Gets or sets the color of the back.
		/// </summary>
		/// <value>The color of the back.</value>
		[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
		public override Color BackColor
		{
			get
			{
				// Reading always yields Color.Empty. Writes still reach the base control.
				return Color.Empty;
			}
			set
			{
				base.BackColor = value;
			}
		}
		#endregion
		#region Public property - Autosize

		/// <summary>
		/// Gets or sets a value indicating whether the control is automatically resized to display its entire content.	
		/// </summary>
		[Category("Layout"), 
		Description("AutoSize overriden to implement EnhancedLabel autosize behaviour - use _AutoSize in UserDefined Settings instead"),
		DefaultValue(typeof(bool), "False")]
		public override bool AutoSize 
		{
			get 
			{
				// Always reports false and keeps the base Label's own sizing off. Sizing is driven
				// only by _AutoSize.
				return false;
			}
			set 
			{
				base.AutoSize = false;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the control is automatically resized to display its entire content.	
		/// </summary>
		[Category("UserDefined Settings"), 
		Description("AutoSize Mode"),
		 DefaultValue(typeof(bool), "False")]
		public bool _AutoSize 
		{
			get 
			{
				return this.bAutoSize;
			}
			set 
			{
				this.bAutoSize = value;
				// Only a repaint is requested here, because the fitting itself runs in OnPaint.
				this.Invalidate();
			}
		}
		#endregion

		#region OnPaint - text drawing
		/// <summary>
		/// Raises the <see cref="E:System.Windows.Forms.Control.Paint"></see> event.
		/// </summary>
		/// <param name="e">A <see cref="T:System.Windows.Forms.PaintEventArgs"></see> that contains the event data.</param>
		protected override void OnPaint(PaintEventArgs e)
		{
			// The size is fitted first, so the sizes read below already reflect auto sizing.
			this.setSizeOfAutoSize();

			System.Drawing.Graphics retGraph = e.Graphics;
			float iAbsWidth		= this.Size.Width;
			float iAbsHeight	= this.Size.Height;

			SolidBrush foreBrush = new SolidBrush(this.ForeColor);
			SolidBrush backBrush = new SolidBrush(this.BackColor);
			SizeF sizeText = e.Graphics.MeasureString(this.Text, this.Font);

			float iTextStartVertical = 0;
			float iTextStartHorizontal = 0;
			int iTextSizeVertical	= this.Size.Height;
			int iTextSizeHorizontal	= this.Size.Width;

			switch (_TextDrawMode)
			{
				case TextDrawModeEnum.Normal :
					iTextSizeVertical	= this.Size.Height;
					iTextSizeHorizontal	= this.Size.Width;
					break;
				case TextDrawModeEnum.Left :
				case TextDrawModeEnum.Right :
					// In the rotated modes the text runs along the control's height, so width and
					// height swap roles. The alignment below then works along the rotated axes.
					iTextSizeVertical	= this.Size.Width;
					iTextSizeHorizontal	= this.Size.Height;
					break;
			}
			switch (this.TextAlign) 
			{
				case ContentAlignment.TopCenter:
				case ContentAlignment.MiddleCenter:
				case ContentAlignment.BottomCenter:
					// Centre offset along the text direction, e.g. width 100 and text 40 wide
					// gives 30. If the text is wider than the space, the result is negative and
					// the text is clipped at both ends.
					iTextStartHorizontal = (iTextSizeHorizontal - sizeText.Width) / 2;
					break;
				case ContentAlignment.TopLeft:
				case ContentAlignment.MiddleLeft:
				case ContentAlignment.BottomLeft:
					iTextStartHorizontal = 0;
					break;
				case ContentAlignment.TopRight:
				case ContentAlignment.MiddleRight:
				case ContentAlignment.BottomRight:
					// Right alignment puts the text end on the far edge, e.g. 100 - 40 = 60.
					iTextStartHorizontal = iTextSizeHorizontal - sizeText.Width;
					break;
			}
			switch (this.TextAlign) 
			{
				case ContentAlignment.TopLeft:
				case ContentAlignment.TopCenter:
				case ContentAlignment.TopRight:
					iTextStartVertical = 0;
					break;
				case ContentAlignment.BottomLeft:
				case ContentAlignment.BottomCenter:
				case ContentAlignment.BottomRight:
					iTextStartVertical = iTextSizeVertical - sizeText.Height;
					break;
				case ContentAlignment.MiddleLeft:
				case ContentAlignment.MiddleCenter:
				case ContentAlignment.MiddleRight:
					iTextStartVertical = (iTextSizeVertical - sizeText.Height) / 2;
					break;
			}
			if (this._TextDrawMode == TextDrawModeEnum.Left)
			{
				float ix = 0;
				float iy = iAbsHeight;
				retGraph.TranslateTransform(ix, iy);
				// After moving the origin to the bottom-left corner, a 270 degree turn makes the x
				// axis point up and the y axis point right, so the text reads bottom to top. The
				// horizontal offset is measured up from the bottom edge and the vertical offset
				// right from the left edge.
				retGraph.RotateTransform(270.0F);
				retGraph.DrawString(this.Text, this.Font, foreBrush, iTextStartHorizontal, iTextStartVertical, StringFormat.GenericDefault);
			}
			else if (this._TextDrawMode == TextDrawModeEnum.Right)
			{
				float ix = iAbsWidth;
				float iy = iAbsHeight;
				retGraph.TranslateTransform(iAbsWidth, 0);
				// After moving the origin to the top-right corner, a 90 degree turn makes the x
				// axis point down and the y axis point left, so the text reads top to bottom. The
				// vertical offset is measured leftward from the right edge.
				retGraph.RotateTransform(90.0F);
				retGraph.DrawString(this.Text, this.Font, foreBrush, iTextStartHorizontal, iTextStartVertical, StringFormat.GenericDefault);
			}
			else
			{
				retGraph.DrawString(this.Text, this.Font, foreBrush, iTextStartHorizontal, iTextStartVertical, StringFormat.GenericDefault);
			}
			foreBrush.Dispose();
			backBrush.Dispose();
		}
		#endregion
		#region OnPaintBackground - gradient drawing
		/// <summary>
		/// Raises the <see cref="E:System.Windows.Forms.Control.Paint"></see> event.
		/// </summary>
		/// <param name="pevent">A <see cref="T:System.Windows.Forms.PaintEventArgs"></see> that contains the event data.</param>
		protected override void OnPaintBackground(PaintEventArgs pevent)
		{
			// If either colour is Transparent, the base background is painted instead. The method
			// returns early, so no 3D border is drawn in that case.
			if (this._GradientColorOne == Color.Transparent || this._GradientColorTwo == Color.Transparent)
			{
				base.OnPaintBackground(pevent);
				return;
			}

			System.Drawing.Graphics retGraph = pevent.Graphics;
			Rectangle DrawRect = new Rectangle (0, 0, this.Width, this.Height);
			Rectangle LeftGradientRect = new Rectangle();
			Rectangle RightGradientRect = new Rectangle();
			Rectangle RightGradientRectFill = new Rectangle();

			switch (this._GradientMode)
			{
				case GradientModeEnum.Horizontal : 
				case GradientModeEnum.Vertical : 
				case GradientModeEnum.ForwardDiagonal :
				case GradientModeEnum.BackwardDiagonal : 
					// The plain modes map one-to-one onto LinearGradientMode. The result is stored
					// in lgm on every paint.
					switch (this._GradientMode)
					{
						case GradientModeEnum.BackwardDiagonal : 
							this.lgm = LinearGradientMode.BackwardDiagonal;
							break;
						case GradientModeEnum.ForwardDiagonal : 
							this.lgm = LinearGradientMode.ForwardDiagonal;
							break;
						case GradientModeEnum.Horizontal : 
							this.lgm = LinearGradientMode.Horizontal;
							break;
						case GradientModeEnum.Vertical : 
							this.lgm = LinearGradientMode.Vertical;
							break;
					}
					using (LinearGradientBrush brush = new LinearGradientBrush(DrawRect, this._GradientColorOne, this._GradientColorTwo, lgm))
					{
						retGraph.FillRectangle(brush, DrawRect);
					}
					break;
				case GradientModeEnum.HorizontalCenter : 
				case GradientModeEnum.VerticalCenter :
					if (this._GradientMode == GradientModeEnum.HorizontalCenter)
					{
						LeftGradientRect = DrawRect;
						// Each half gets an integer half of the width, e.g. width 200 gives 0..99
						// and 100..199; the right half takes an odd pixel (width 201: 100..200).
						LeftGradientRect.Width = DrawRect.Width / 2;
						RightGradientRect = LeftGradientRect;
						RightGradientRect.X = DrawRect.Width / 2;
						RightGradientRect.Width = DrawRect.Width - DrawRect.Width / 2;
						RightGradientRectFill = RightGradientRect;
						// The right half's brush spans one pixel beyond each side of the area it
						// fills, so edge pixels fall inside the gradient and not its tiled repeat.
						RightGradientRectFill.X--;
						RightGradientRectFill.Width += 2;
						// The right half runs from colour two to colour one, mirroring the left
						// half. Colour one sits at both outer edges and colour two meets in the
						// middle.
						using (LinearGradientBrush brush = new LinearGradientBrush(RightGradientRectFill, this._GradientColorTwo, this._GradientColorOne, LinearGradientMode.Horizontal))
						{
							retGraph.FillRectangle(brush, RightGradientRect);
						}
						using (LinearGradientBrush brush = new LinearGradientBrush(LeftGradientRect, this._GradientColorOne, this._GradientColorTwo, LinearGradientMode.Horizontal))
						{
							retGraph.FillRectangle(brush, LeftGradientRect);
						}
					}
					else if (this._GradientMode == GradientModeEnum.VerticalCenter)
					{
						LeftGradientRect = DrawRect;
						LeftGradientRect.Height = DrawRect.Height / 2;
						RightGradientRect = LeftGradientRect;
						RightGradientRect.Y = DrawRect.Height / 2;
						RightGradientRect.Height = DrawRect.Height - DrawRect.Height / 2;
						// Same one-pixel widening as the horizontal case, along the y axis.
						RightGradientRectFill = RightGradientRect;
						RightGradientRectFill.Y--;
						RightGradientRectFill.Height += 2;
						using (LinearGradientBrush brush = new LinearGradientBrush(LeftGradientRect, this._GradientColorOne, this._GradientColorTwo, LinearGradientMode.Vertical))
						{
							retGraph.FillRectangle(brush, LeftGradientRect);
						}
						using (LinearGradientBrush brush = new LinearGradientBrush(RightGradientRectFill, this._GradientColorTwo, this._GradientColorOne, LinearGradientMode.Vertical))
						{
							retGraph.FillRectangle(brush, RightGradientRect);
						}
					}
					break;
				case GradientModeEnum.HorizontalTwoLines :
				case GradientModeEnum.VerticalTwoLines :
					if (this._GradientMode == GradientModeEnum.HorizontalTwoLines)
					{
						// Unlike the centre modes, both halves use the same one-to-two ramp. The
						// pattern repeats twice, with a hard step from colour two back to colour
						// one in the middle.
						LeftGradientRect = DrawRect;
						LeftGradientRect.Width = DrawRect.Width / 2;
						RightGradientRect = LeftGradientRect;
						RightGradientRect.X = DrawRect.Width / 2;
						RightGradientRect.Width = DrawRect.Width - DrawRect.Width / 2;
						using (LinearGradientBrush brush = new LinearGradientBrush(LeftGradientRect, this._GradientColorOne, this._GradientColorTwo, LinearGradientMode.Horizontal))
						{
							retGraph.FillRectangle(brush, LeftGradientRect);
						}
						using (LinearGradientBrush brush = new LinearGradientBrush(RightGradientRect, this._GradientColorOne, this._GradientColorTwo, LinearGradientMode.Horizontal))
						{
							retGraph.FillRectangle(brush, RightGradientRect);
						}
					} 
					else if (this._GradientMode == GradientModeEnum.VerticalTwoLines)
					{
						LeftGradientRect = DrawRect;
						LeftGradientRect.Height = DrawRect.Height / 2;
						RightGradientRect = LeftGradientRect;
						RightGradientRect.Y = DrawRect.Height / 2;
						RightGradientRect.Height = DrawRect.Height - DrawRect.Height / 2;
						using (LinearGradientBrush brush = new LinearGradientBrush(LeftGradientRect, this._GradientColorOne, this._GradientColorTwo, LinearGradientMode.Vertical))
						{
							retGraph.FillRectangle(brush, LeftGradientRect);
						}
						using (LinearGradientBrush brush = new LinearGradientBrush(RightGradientRect, this._GradientColorOne, this._GradientColorTwo, LinearGradientMode.Vertical))
						{
							retGraph.FillRectangle(brush, RightGradientRect);
						}
					}
					break;
			}
			// The border is drawn last so it sits on top of the gradient, over the full control
			// rectangle.
			ControlPaint.DrawBorder3D(retGraph, DrawRect, b3dstyle);
		}
		#endregion
		#region Autosize actions
		private void setSizeOfAutoSize()
		{
			// Sizing is done from inside painting. Changing _AutoSize only invalidates, so the
			// resize happens on the next paint.
			if (this._AutoSize)
			{
				switch (this._TextDrawMode)
				{
					case TextDrawModeEnum.Left :
					case TextDrawModeEnum.Right :
						SizeF sizerot = TextRenderer.MeasureText(this.Text, this.Font);
						// Rotated text runs along the height, so the measured text height becomes
						// the width and the measured width becomes the height.
						this.Width = int.Parse(sizerot.Height.ToString());
						this.Height = int.Parse(sizerot.Width.ToString());
						break;
					default :
						SizeF size = TextRenderer.MeasureText(this.Text, this.Font);
						this.Width = int.Parse(size.Width.ToString());
						this.Height = int.Parse(size.Height.ToString());
						break;
				}
			}
		}
		#endregion

		#region Clean up any resources being used.
		/// <summary>
		/// Releases the unmanaged resources used by the <see cref="EnhancedLabel"/> and optionally releases the managed resources.
		/// </summary>
		/// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
		protected override void Dispose( bool disposing )
		{
			// components is only created by InitializeComponent. It may be null here, so it is
			// disposed only when set.
			if( disposing && this.components != null )
			{
				this.components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion
		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion
	}
}
