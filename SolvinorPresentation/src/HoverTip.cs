using System;
using System.Drawing;
using System.Windows.Forms;

namespace Solvinor.Presentation
{
	/// <summary>
	/// A tip that hovers over a screen: ShowTip puts the text at a screen point after Delay
	/// milliseconds, HideTip takes it away (and a tip not yet shown with it). The text wraps at
	/// MaxWidth pixels in the font of TipForm.TextContainer.
	/// </summary>
	public class HoverTip
	{
		public const int MaxWidth = 400;

		private readonly TipWindow _tipWindow = new TipWindow();
		private readonly Timer _delayTimer = new Timer();
		private int _delay;
		private int _opacity = 100;

		public HoverTip()
		{
			_delayTimer.Tick += delegate
			{
				_delayTimer.Stop();
				_tipWindow.Show();
			};
		}

		/// <summary>
		/// Milliseconds from ShowTip until the tip shows.
		/// </summary>
		public int Delay
		{
			get { return _delay; }
			set { _delay = value; }
		}

		/// <summary>
		/// Percent: 100 is opaque. Kept only: the tip window is drawn opaque.
		/// </summary>
		public int Opacity
		{
			get { return _opacity; }
			set { _opacity = value; }
		}

		public string Text
		{
			get { return _tipWindow.TextContainer.Text; }
			set { _tipWindow.TextContainer.Text = value; }
		}

		public TipWindow TipForm
		{
			get { return _tipWindow; }
		}

		/// <summary>
		/// Shows the tip with its top left at the screen point x, y.
		/// </summary>
		public void ShowTip(int x, int y)
		{
			_delayTimer.Stop();
			_tipWindow.Location = new Point(x, y);
			if (_delay > 0)
			{
				_delayTimer.Interval = _delay;
				_delayTimer.Start();
			}
			else
			{
				_tipWindow.Show();
			}
		}

		public void HideTip()
		{
			_delayTimer.Stop();
			_tipWindow.Hide();
		}
	}

	/// <summary>
	/// The window of a HoverTip: a pop-up tool window on top of the others, as large as its text,
	/// that is never activated, so the focus stays where the user types (WS_POPUP;
	/// WS_EX_TOOLWINDOW, WS_EX_TOPMOST, WS_EX_NOACTIVATE).
	/// </summary>
	public class TipWindow : Control
	{
		private readonly Label _textContainer = new Label();

		public TipWindow()
		{
			SetTopLevel(true);
			Visible = false;
			BackColor = SystemColors.Info;
			_textContainer.Dock = DockStyle.Fill;
			_textContainer.ForeColor = SystemColors.InfoText;
			_textContainer.BorderStyle = BorderStyle.FixedSingle;
			_textContainer.Padding = new Padding(3);
			_textContainer.TextChanged += delegate { FitToText(); };
			_textContainer.FontChanged += delegate { FitToText(); };
			Controls.Add(_textContainer);
		}

		public Label TextContainer
		{
			get { return _textContainer; }
		}

		// The text wraps at HoverTip.MaxWidth; the window takes its size with the padding and
		// border around it.
		private void FitToText()
		{
			SizeF text;
			using (Graphics g = CreateGraphics())
			{
				text = g.MeasureString(_textContainer.Text, _textContainer.Font, HoverTip.MaxWidth, StringFormat.GenericDefault);
			}
			Size = new Size((int)Math.Ceiling(text.Width) + _textContainer.Padding.Horizontal + 2, (int)Math.Ceiling(text.Height) + _textContainer.Padding.Vertical + 2);
		}

		protected override CreateParams CreateParams
		{
			get
			{
				CreateParams cp = base.CreateParams;
				cp.Style = unchecked((int)0x80000000);
				cp.ExStyle = 0x80 | 0x08 | 0x08000000;
				return cp;
			}
		}
	}
}
