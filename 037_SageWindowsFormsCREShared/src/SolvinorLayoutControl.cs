using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Sage.Windows.Forms.CommonLayoutControls;

namespace Sage.Windows.Forms.CRE.Shared
{
	/// <summary>
	/// The SolvinorLayoutControl encapsulates the Solvinor frame layout control.
	/// Use this class to support the standard Solvinor header, description and image areas.
	/// </summary>
	public class SolvinorLayoutControl : System.Windows.Forms.UserControl
	{
		private ContentDescriptionControl _DescriptionControl = null;	// lazy construct
		private ApplicationHeaderControl _AppHeader = null;				// lazy construct
		private LozengesControl _Lozenge = null;						// lazy construct
		private LayoutImageControl _LayoutImage = null;					// lazy construct
		private Sage.Windows.Forms.CommonLayoutControls.FrameLayoutControl _LayoutControl;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public SolvinorLayoutControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// InitializeComponent does not create this container, yet the lazy getters below add
			// to it, so it must exist before the area controls are assigned.
			if (components == null)
				components = new System.ComponentModel.Container();

			// Each getter builds its control on first use and registers it in components, so
			// Dispose releases the header, image and description controls with this control.
			_LayoutControl.HeaderAreaControl = this.ApplicationHeader;
			_LayoutControl.ImageAreaControl = this.LayoutImage;
			_LayoutControl.ContentDescriptionAreaControl = this.ContentDescription;
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// This also disposes every area control that the getters added to the container.
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this._LayoutControl = new Sage.Windows.Forms.CommonLayoutControls.FrameLayoutControl();
			this.SuspendLayout();
			// 
			// _LayoutControl
			// 
			this._LayoutControl.AutoScroll = true;
			this._LayoutControl.AutoScrollMinSize = new System.Drawing.Size(700, 500);
			this._LayoutControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this._LayoutControl.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, ((System.Byte)(0)));
			this._LayoutControl.Location = new System.Drawing.Point(0, 0);
			this._LayoutControl.Name = "_LayoutControl";
			this._LayoutControl.ShowFrameControlArea = true;
			this._LayoutControl.ShowImageArea = true;
			this._LayoutControl.ShowNavigationBar = true;
			this._LayoutControl.ShowNavigationImageArea = true;
			this._LayoutControl.ShowStatusBarArea = false;
			this._LayoutControl.Size = new System.Drawing.Size(850, 750);
			this._LayoutControl.StatusBarAreaControl = null;
			this._LayoutControl.TabIndex = 0;
			// 
			// SolvinorLayoutControl
			// 
			this.Controls.Add(this._LayoutControl);
			this.Name = "SolvinorLayoutControl";
			this.Size = new System.Drawing.Size(850, 750);
			this.ResumeLayout(false);

		}
		#endregion		
		#region Layout components
		/// <summary>
		/// Retrieve the derived <see cref="ContentDescriptionControl"/>.
		/// </summary>
		private ContentDescriptionControl ContentDescription
		{
			get 
			{
				if (_DescriptionControl == null)
				{
					_DescriptionControl = new ContentDescriptionControl();
					components.Add(_DescriptionControl);
				}
				return _DescriptionControl;
			}
		}
		/// <summary>
		/// Retrieve the derived <see cref="ApplicationHeaderControl"/>.
		/// </summary>
		private ApplicationHeaderControl ApplicationHeader
		{
			get 
			{
				if (_AppHeader == null)
				{
					_AppHeader = new ApplicationHeaderControl();
					components.Add(_AppHeader);

					// Lozenges is retrieved indirectly from the headercontrol
					if (_Lozenge == null)
						_Lozenge = new LozengesControl();
					// The lozenge control is attached only when the header is first built. Later
					// reads return the same header without reattaching it.
					_AppHeader.LozengesAreaControl = _Lozenge;
				}
				return _AppHeader;
			}
		}
		/// <summary> 
		/// Retrieve the derived <see cref="LayoutImageControl"/>.
		/// </summary>
		private LayoutImageControl LayoutImage
		{
			get 
			{
				if (_LayoutImage == null)
				{
					_LayoutImage = new LayoutImageControl();
					components.Add(_LayoutImage);
				}
				return _LayoutImage;
			}
		}
		/// <summary>
		/// Retrieve the frame layout.
		/// </summary>
		[ Browsable(false) ]
		public FrameLayoutControl FrameLayoutControl
		{
			get { return _LayoutControl; }
		}

		/// <summary>
		/// Exposes the application title that appears in the header control.
		/// </summary>
		public string ApplicationTitle
		{
			// The header already exists after construction, so this does not create a new one.
			set { ApplicationHeader.ApplicationTitle = value; }
			get { return ApplicationHeader.ApplicationTitle; }
		}
		#endregion
	}
}
