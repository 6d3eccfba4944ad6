using System.Drawing;
using System.Windows.Forms;

namespace Sage.Windows.Forms.CommonLayoutControls
{
	/// <summary>
	/// The frame of a screen, in areas that each hold the one control put into them: the
	/// application header across the top and the status bar across the bottom; on the left the
	/// navigation and image column (navigation bar above, image below); on the right the content
	/// description, the content and the frame controls (the command buttons) one above the other.
	/// An area takes the height (the left column the width) of the control put into it, the
	/// content area the rest. Each area shows while its Show... property is true; the navigation
	/// bar and the image also need ShowNavigationImageArea. All areas show at first.
	/// </summary>
	public class FrameLayoutControl : UserControl
	{
		private readonly Panel _header = Area(DockStyle.Top);
		private readonly Panel _status = Area(DockStyle.Bottom);
		private readonly Panel _navigationImage = Area(DockStyle.Left);
		private readonly Panel _navigation = Area(DockStyle.Fill);
		private readonly Panel _image = Area(DockStyle.Bottom);
		private readonly Panel _main = Area(DockStyle.Fill);
		private readonly Panel _description = Area(DockStyle.Top);
		private readonly Panel _content = Area(DockStyle.Fill);
		private readonly Panel _frameControls = Area(DockStyle.Bottom);

		private bool _showHeader = true;
		private bool _showStatus = true;
		private bool _showNavigationImage = true;
		private bool _showNavigation = true;
		private bool _showImage = true;
		private bool _showDescription = true;
		private bool _showFrameControls = true;

		public FrameLayoutControl()
		{
			SuspendLayout();
			_navigationImage.BackColor = Color.FromArgb(241, 239, 236);
			_main.BackColor = Color.White;
			// docking runs from the last control added: header and status bar span the width
			_navigationImage.Controls.Add(_navigation);
			_navigationImage.Controls.Add(_image);
			_main.Controls.Add(_content);
			_main.Controls.Add(_description);
			_main.Controls.Add(_frameControls);
			Controls.Add(_main);
			Controls.Add(_navigationImage);
			Controls.Add(_status);
			Controls.Add(_header);
			Size = new Size(800, 600);
			ResumeLayout(false);
		}

		private static Panel Area(DockStyle dock)
		{
			Panel area = new Panel();
			area.Dock = dock;
			return area;
		}

		private static Control Get(Panel area)
		{
			return area.Controls.Count > 0 ? area.Controls[0] : null;
		}

		private static void Put(Panel area, Control control, Control sized)
		{
			area.Controls.Clear();
			if (control == null)
			{
				return;
			}
			if (sized.Dock == DockStyle.Left)
			{
				sized.Width = control.Width;
			}
			else if (sized.Dock != DockStyle.Fill)
			{
				sized.Height = control.Height;
			}
			control.Dock = DockStyle.Fill;
			area.Controls.Add(control);
		}

		public bool ShowApplicationHeaderBar
		{
			get { return _showHeader; }
			set { _showHeader = _header.Visible = value; }
		}

		public bool ShowStatusBarArea
		{
			get { return _showStatus; }
			set { _showStatus = _status.Visible = value; }
		}

		public bool ShowNavigationImageArea
		{
			get { return _showNavigationImage; }
			set { _showNavigationImage = _navigationImage.Visible = value; }
		}

		public bool ShowNavigationBar
		{
			get { return _showNavigation; }
			set { _showNavigation = _navigation.Visible = value; }
		}

		public bool ShowImageArea
		{
			get { return _showImage; }
			set { _showImage = _image.Visible = value; }
		}

		public bool ShowContentDescriptionArea
		{
			get { return _showDescription; }
			set { _showDescription = _description.Visible = value; }
		}

		public bool ShowFrameControlArea
		{
			get { return _showFrameControls; }
			set { _showFrameControls = _frameControls.Visible = value; }
		}

		public Control HeaderAreaControl
		{
			get { return Get(_header); }
			set { Put(_header, value, _header); }
		}

		public Control StatusBarAreaControl
		{
			get { return Get(_status); }
			set { Put(_status, value, _status); }
		}

		/// <summary>
		/// The navigation bar; the left column takes its width.
		/// </summary>
		public UserControl NavigationBarControl
		{
			get { return (UserControl)Get(_navigation); }
			set { Put(_navigation, value, _navigationImage); }
		}

		public Control ImageAreaControl
		{
			get { return Get(_image); }
			set { Put(_image, value, _image); }
		}

		public Control ContentDescriptionAreaControl
		{
			get { return Get(_description); }
			set { Put(_description, value, _description); }
		}

		public Control ContentAreaControl
		{
			get { return Get(_content); }
			set { Put(_content, value, _content); }
		}

		public Control FrameControlAreaControl
		{
			get { return Get(_frameControls); }
			set { Put(_frameControls, value, _frameControls); }
		}
	}
}
