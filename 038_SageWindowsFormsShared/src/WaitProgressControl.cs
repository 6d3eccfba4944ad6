using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// Control class implementing an infinite spinning ball Gif with a stack of label controls for text.
	/// </summary>
	public class WaitProgressControl : System.Windows.Forms.UserControl
	{
		#region Members
		private const int LABEL_HEIGHT = 16;
		private const int LABEL_WIDTH_PAD = 4;
		private const int GIF_WIDTH_PAD = 64;
		private const int LABEL_LOCATION_X = 56;
		private const int OFFSET_Y = 40;
		private static readonly Point _gifPoint;

		// Manages the label controls containing our text
		private Label[] _labels;

		// Manges the Gif animation
		private Bitmap _animatedImage = null;
		private bool _animationRunning = false;

		private System.ComponentModel.Container components = null;
		#endregion


		#region Constructors and Destructor
		static WaitProgressControl()
		{
			// The GIF is drawn one label height down, the same top offset as the first label.
			_gifPoint = new Point(0, LABEL_HEIGHT);
		}


		/// <summary>
		/// Public constructor initializes special UC style and loads the Gif image used for inifnite animation
		/// </summary>
		public WaitProgressControl()
		{
			InitializeComponent();

			// Initialize DoubleBuffer and other styles for this control.
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			SetStyle(ControlStyles.UserPaint, true);
			SetStyle(ControlStyles.DoubleBuffer, true);
			SetStyle(ControlStyles.ResizeRedraw, true);

			// Load the Gif that is to be animated
			_animatedImage = new Bitmap(this.GetType(), "wait.gif");
		}
		#endregion


		#region Properties

		private string[] _text = new string[0];
		/// <summary>
		/// Property to get/set the text to display.  Setting this property causes a relayout of the labels.
		/// </summary>
		public string[] ControlText
		{
			get { return _text; }
			set
			{
				_text = value;
				CreateLabels();
			}
		}
		#endregion
		

		#region Methods

		/// <summary>
		/// Start the Gif animation
		/// </summary>
		public void Start()
		{
			// The lock is shared with Stop, OnPaint and OnFrameChanged, since ImageAnimator raises
			// frame changes on its own thread.
			lock (this)
			{
				// Start is idempotent; a second call registers no second frame handler.
				if((ImageAnimator.CanAnimate(_animatedImage)) && (!_animationRunning)) 
				{
					ImageAnimator.Animate(_animatedImage, new EventHandler(OnFrameChanged));
					_animationRunning = true;
				}
			}
		}


		/// <summary>
		/// Stop the Gif animation
		/// </summary>
		public void Stop()
		{
			lock (this)
			{
				if(_animationRunning) 
				{
					_animationRunning = false;
					ImageAnimator.StopAnimate(_animatedImage, new EventHandler(OnFrameChanged));
				}
			}
		}


		/// <summary>
		/// Provides an exact size for the control.  It is the width of the longest text control plus room for
		/// the Gif, and the height of the label stack plus a label height above and below.
		/// </summary>
		/// <returns></returns>
		public Size ExactSize()
		{
			// Height is one label per line plus one label height above and below, e.g. 3 lines
			// give 3*16+32 = 80; width adds 64 for the GIF to the widest label.
			return new Size(GetLongestLabelWidth() + GIF_WIDTH_PAD, _labels.Length * LABEL_HEIGHT + LABEL_HEIGHT * 2);
		}
		#endregion


		#region Overrides

		/// <summary>
		/// Clean up all our disposable members.  Make sure animation is stopped as well.
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose(bool disposing)
		{
			lock (this)
			{
				if (disposing)
				{
					if (components != null)
					{
						components.Dispose();
					}

					if (_animatedImage != null)
					{
						// Animation is stopped before disposing so the animator no longer touches
						// the bitmap.
						Stop();
						_animatedImage.Dispose();
						_animatedImage = null;
					}
				}
				base.Dispose(disposing);
			}
		}
		#endregion


		#region Private Methods

		/// <summary>
		/// Required method for Designer support.
		/// </summary>
		private void InitializeComponent()
		{
			// 
			// WaitProgressControl
			// 
			this.Name = "WaitProgressControl";
		}


		/// <summary>
		/// Build one label for each string.  Could be one or many lines in length.  Provides room for
		/// the gif on left, and vertical offset to center the labels.
		/// </summary>
		private void CreateLabels()
		{
			SuspendLayout();

			// Remove any old labels from the previous list
			if (_labels != null)
			{
				foreach (Label label in _labels)
				{
					this.Controls.Remove(label);
					label.Dispose();
				}
			}

			// CreateGraphics needs a window handle and creates one if there is none yet.
			Graphics g = this.CreateGraphics();

			try
			{
				_labels = new Label[_text.Length];

				for (int i = 0; i < _text.Length; i++)
				{
					_labels[i] = new Label();
					// Width is the measured text plus 4 pixels, truncated to int, so text is not
					// clipped.
					_labels[i].Size = new Size((int)g.MeasureString(_text[i], this.Font).Width + LABEL_WIDTH_PAD, LABEL_HEIGHT);
					_labels[i].TabIndex = i;
					// Labels stack at x 56, right of the GIF, from y 16 down in 16-pixel rows.
					_labels[i].Location = new Point(LABEL_LOCATION_X, LABEL_HEIGHT + (i * LABEL_HEIGHT));
					_labels[i].Text = _text[i];
				}

				this.Controls.AddRange(_labels);
			}
			finally
			{
				g?.Dispose();
			}

			ResumeLayout(false);
		}


		/// <summary>
		/// Find the widest of the array of labels.
		/// </summary>
		/// <returns></returns>
		private int GetLongestLabelWidth()
		{
			int width = 0;

			if (_labels != null)
			{
				foreach (Label label in _labels)
				{
					if (label.Width > width)
					{
						width = label.Width;
					}
				}
			}

			return width;
		}
		#endregion
		

		#region Overrides

		/// <summary>
		/// Overidden to actually paint any Gif we are supposed to by drawing it directly to this
		/// control.
		/// </summary>
		/// <param name="e">Paint event parameter.</param>
		protected override void OnPaint(PaintEventArgs e)
		{
			lock (this)
			{
				base.OnPaint(e);

				if (_animationRunning)
				{
					// Advances the GIF to its current frame before drawing it.
					ImageAnimator.UpdateFrames();
				}

				e.Graphics.DrawImage(_animatedImage, _gifPoint);
			}
		}
		#endregion
		

		#region Events

		/// <summary>
		/// Toggled from the ImageAnimator object when an embedded frame changes.  When that happens we
		/// redraw the control to see the image.  ImageAnimator only does a repaint on FrameDimensionTime
		/// but doesn't invalidate the control rect to redraw as this is generic code.  That's why we
		/// hook this event and redo it.  Must be executed on the main dialogs thread...
		/// </summary>
		/// <param name="o">Unused</param>
		/// <param name="e">Unused</param>
		private void OnFrameChanged(object o, EventArgs e)
		{
			lock (this) 
			{
				if (_animationRunning)
				{
					if (InvokeRequired)
					{
						// On other thread...must get on the correct thread.
						BeginInvoke(new EventHandler(OnFrameChanged), new object[] {o, e});
					}
					else
					{               
						// We should only need to invalidate the area of the Gif not the whole control
						// but for some reason primarily in this scenario (one large label stack on top
						// of gif) only invalidating and redrawing part of it yields half gifs.
						GraphicsUnit unit = GraphicsUnit.Pixel;
						RectangleF gifRect = _animatedImage.GetBounds(ref unit);
						gifRect.Offset(_gifPoint.X, _gifPoint.Y);
                    
						// Only the GIF's rectangle, moved to where it is drawn, is repainted.
						this.Invalidate(new Region(gifRect));   
					}
				}                
			}
		}
		#endregion
	}
}
