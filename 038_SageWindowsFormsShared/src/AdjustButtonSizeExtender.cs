using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// Extender that adds AdjustSize and MinimumWidth properties to buttons. Each value is kept in
	/// a hashtable keyed by the button instance.
	/// </summary>
	[ProvideProperty("AdjustSize", typeof(Control))]
	[ProvideProperty("MinimumWidth", typeof(Control))]	
	public class AdjustButtonSizeExtender : System.ComponentModel.Component, System.ComponentModel.IExtenderProvider
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private Hashtable _htAdjustSize=new Hashtable();
		private Hashtable _htEventHandlers=new Hashtable();
		private Hashtable _htMinimumWidth=new Hashtable();

		public AdjustButtonSizeExtender(System.ComponentModel.IContainer container)
		{			
			///
			/// Required for Windows.Forms Class Composition Designer support
			///
			container.Add(this);
			InitializeComponent();
		}

		public AdjustButtonSizeExtender()
		{			
			///
			/// Required for Windows.Forms Class Composition Designer support
			///
			InitializeComponent();
		}

		#region Component Designer generated code
		
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}

		#endregion

		#region IExtenderProvider Members

		public bool CanExtend(object extendee)
		{
			if (extendee is Button) {
				return true;
			}
			return false;
		}

		#endregion



		public bool GetAdjustSize(object extendee) {			
			return 
				(_htAdjustSize != null) &&
				(_htAdjustSize.Contains(extendee)) &&
				((bool)_htAdjustSize[extendee]);
		}

		public int GetMinimumWidth(object extendee) {
			if ((_htMinimumWidth != null) &&
				_htMinimumWidth.Contains(extendee)) {
				return (int)_htMinimumWidth[extendee];
			}
			return 0;			
		}


		public void SetAdjustSize(object extendee, bool bAdjustSize) {
			// Turning the property off also unhooks the TextChanged handler stored for this
			// button, so its caption no longer resizes it.
			if (bAdjustSize == false) {
				if (_htAdjustSize.Contains(extendee)) {
					_htAdjustSize.Remove(extendee);
				}
				if (_htEventHandlers.Contains(extendee)) {
					Button btn=(Button)extendee;					
					btn.TextChanged -= (EventHandler)_htEventHandlers[extendee];
					_htEventHandlers.Remove(extendee);
				}

			} else {
				Button btn=(Button) extendee;			
			
				// No handler is attached in design mode, so resizing happens only at run time. The
				// handler table stops a second subscription if AdjustSize is set true twice.
				if ((btn != null) &&
					(!_htEventHandlers.Contains(extendee) &&
					!this.DesignMode)) {

					EventHandler ev=new System.EventHandler(this.OnTextChanged);
					_htEventHandlers[extendee]=ev;
					btn.TextChanged += ev;
				}
				
				if (_htAdjustSize != null) {
					_htAdjustSize[extendee]=bAdjustSize;
				}			

				// The button's current width becomes its minimum, so later resizing never goes
				// below the width it had when enabled.
				SetMinimumWidth(extendee, btn.Width);
			}
			
		}



		public void SetMinimumWidth(object extendee, int nWidth) {
			// Zero means "no minimum": the entry is removed, and GetMinimumWidth then reports 0
			// again.
			if (nWidth == 0) {
				if (_htMinimumWidth.Contains(extendee)) {
					_htMinimumWidth.Remove(extendee);
				}
				return;
			} 
			
			if (_htMinimumWidth != null) {
				_htMinimumWidth[extendee] = nWidth;
			}
		}

		private void OnTextChanged(object sender, EventArgs e) {
			if (GetAdjustSize(sender)) {
				CalculateWidth(sender);
			}			
		}

		private void CalculateWidth(object sender) {

			Button btnSender = sender as Button;
			if (btnSender == null) return;

			Label lbl = new Label();
			lbl.AutoSize=true;
			lbl.Text = btnSender.Text;
			
			// Adds 10 pixels of padding to the measured caption: a 60-pixel caption gives a
			// 70-pixel button.
			// PreferredWidth: under Mono an auto-sized label that is on no form keeps its default Width.
			int nNewWidth = lbl.PreferredWidth + 10;

			// The width is set only when it exceeds the minimum. A shorter caption can still
			// narrow the button, but never below that minimum.
			if (GetMinimumWidth(sender) < nNewWidth) {
				btnSender.Size = new Size(nNewWidth, btnSender.Height);
			}
		}
		
	}
}
