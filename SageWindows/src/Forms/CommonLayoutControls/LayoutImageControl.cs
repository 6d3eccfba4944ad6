using System.Drawing;
using System.Windows.Forms;

namespace Sage.Windows.Forms.CommonLayoutControls
{
	/// <summary>
	/// An image of the layout (a company or product image), centred; the control takes the
	/// image's height when the image is set.
	/// </summary>
	public class LayoutImageControl : UserControl
	{
		private readonly PictureBox _picture = new PictureBox();

		public LayoutImageControl()
		{
			_picture.Dock = DockStyle.Fill;
			_picture.SizeMode = PictureBoxSizeMode.CenterImage;
			Controls.Add(_picture);
			Size = new Size(264, 96);
		}

		public Image LayoutImage
		{
			get { return _picture.Image; }
			set
			{
				_picture.Image = value;
				if (value != null)
				{
					Height = value.Height;
				}
			}
		}
	}
}
