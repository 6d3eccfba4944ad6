using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// Summary description for WizardContentHost.
	/// </summary>
    [ToolboxItem( false), DesignTimeVisible(false)]
	public sealed partial class WizardContentHost : UserControl
	{
		#region Private Members
		
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private Panel pnlTopEdgeSpacing;
		private Panel pnlBottomEdgeSpacing;
		private Panel pnlLeftEdgeSpacing;
		private Panel pnlRightEdgeSpacing;
		private Panel pnlContentPage;

		#endregion Private Members

		#region Events
		
		public event ControlDeactivatingEventHandler ControlDeactivating; 
		public event HelpEventHandler HelpRequestedEvent; 
		
		#endregion Events

		#region Constructor
		
		public WizardContentHost()
		{

			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		
		#endregion Constructor

		#region UI Methods

		/// <summary>
		/// Adds a pages to the content host
		/// </summary>
		/// <param name="ctrl"></param>
		internal void AddControls( UserControl ctrl, bool bPrepareForPreview)
		{
			// Pages start hidden; making one visible triggers OnCtrlVisibleChanged, which docks
			// and focuses it.
			ctrl.Visible = false;

			// Enable Auto scroll for the control
            ( (ScrollableControl)ctrl).AutoScroll = true;
			
			// This control will always have a single page and hence no need to maintain a list
			//
			pnlContentPage.Controls.Add( ctrl);
			// The handler is removed again in Dispose through UnRegisterEvents.
			RegisterEvents( ctrl);

			if( bPrepareForPreview)
			{
				PrepareForPreviewMode( ctrl);
			}
		}
		/// <summary>
		/// Returns false only when a handler cancels; with no visible page, refCtrl stays null and
		/// the result is still true.
		/// </summary>
		internal bool ControlDeactivate( out Control refCtrl)
		{
			refCtrl = null;

			// Find the visible page and ask whether it may be deactivated
			int iCount =  pnlContentPage.Controls.Count;
			for( int i = 0; i < iCount; i++)
			{
				// get reference to the control
				Control  refControl = pnlContentPage.Controls[i];
				// Non-UserControl children are skipped, so only hosted pages are asked.
				if( refControl == null || !(refControl is UserControl))
				{
					continue;
				}
				if( !refControl.Visible)
				{
					continue;
				}
				// raise a deactivate event
				//
				if( ControlDeactivating != null)
				{
					// Handlers see Cancel as false and set it to veto leaving the page.
					CancelEventArgs  ev = new  CancelEventArgs( false);
					ControlDeactivating( refControl, ev);
					if( ev.Cancel)
					{
						return false;
					}
				}

				refCtrl = refControl;
				return true;
			}
			return true;
		}
		#endregion UI Methods

		#region Event Handlers

		private void RegisterEvents( UserControl ctrl)
		{
			ctrl.VisibleChanged += new EventHandler( OnCtrlVisibleChanged);
		}
		private void UnRegisterEvents()
		{
			// The loop casts every child to UserControl, so only UserControls may be added to
			// pnlContentPage.
			foreach( UserControl ctrl in  pnlContentPage.Controls)
			{
				ctrl.VisibleChanged -= new EventHandler( OnCtrlVisibleChanged);
			}
		}
		// To adjust the size when use scales the content page control
		private void OnCtrlVisibleChanged(object sender, EventArgs e)
		{
			//  if ctrl element is being made visible, scroll it into view
			if( Visible)
			{
				UserControl ctrl = sender as UserControl;
				if( ctrl != null)
				{
					ctrl.Dock = DockStyle.Fill;
					ctrl.Focus();
					ctrl.Select();
				}
				// Scrolling to the top spacer resets the scroll position to the top edge.
				this.ScrollControlIntoView( pnlTopEdgeSpacing);
			}
		}
		#endregion Event Handlers

		#region Cleanup

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				UnRegisterEvents();
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#endregion  Cleanup

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.pnlTopEdgeSpacing = new System.Windows.Forms.Panel();
			this.pnlBottomEdgeSpacing = new System.Windows.Forms.Panel();
			this.pnlLeftEdgeSpacing = new System.Windows.Forms.Panel();
			this.pnlRightEdgeSpacing = new System.Windows.Forms.Panel();
			this.pnlContentPage = new System.Windows.Forms.Panel();
			this.SuspendLayout();
			// 
			// pnlTopEdgeSpacing
			// 
			this.pnlTopEdgeSpacing.BackColor = System.Drawing.Color.Transparent;
			this.pnlTopEdgeSpacing.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlTopEdgeSpacing.Location = new System.Drawing.Point(0, 0);
			this.pnlTopEdgeSpacing.Name = "pnlTopEdgeSpacing";
			this.pnlTopEdgeSpacing.Size = new System.Drawing.Size(528, 24);
			this.pnlTopEdgeSpacing.TabIndex = 0;
			// 
			// pnlBottomEdgeSpacing
			// 
			this.pnlBottomEdgeSpacing.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlBottomEdgeSpacing.Location = new System.Drawing.Point(0, 400);
			this.pnlBottomEdgeSpacing.Name = "pnlBottomEdgeSpacing";
			this.pnlBottomEdgeSpacing.Size = new System.Drawing.Size(528, 24);
			this.pnlBottomEdgeSpacing.TabIndex = 1;
			// 
			// pnlLeftEdgeSpacing
			// 
			this.pnlLeftEdgeSpacing.BackColor = System.Drawing.Color.Transparent;
			this.pnlLeftEdgeSpacing.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlLeftEdgeSpacing.Location = new System.Drawing.Point(0, 24);
			this.pnlLeftEdgeSpacing.Name = "pnlLeftEdgeSpacing";
			this.pnlLeftEdgeSpacing.Size = new System.Drawing.Size(24, 376);
			this.pnlLeftEdgeSpacing.TabIndex = 2;
			// 
			// pnlRightEdgeSpacing
			// 
			this.pnlRightEdgeSpacing.BackColor = System.Drawing.Color.Transparent;
			this.pnlRightEdgeSpacing.Dock = System.Windows.Forms.DockStyle.Right;
			this.pnlRightEdgeSpacing.Location = new System.Drawing.Point(504, 24);
			this.pnlRightEdgeSpacing.Name = "pnlRightEdgeSpacing";
			this.pnlRightEdgeSpacing.Size = new System.Drawing.Size(24, 376);
			this.pnlRightEdgeSpacing.TabIndex = 3;
			// 
			// pnlContentPage
			// 
			this.pnlContentPage.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlContentPage.Location = new System.Drawing.Point(24, 24);
			this.pnlContentPage.Name = "pnlContentPage";
			this.pnlContentPage.Size = new System.Drawing.Size(480, 376);
			this.pnlContentPage.TabIndex = 4;
			// 
			// WizardContentHost
			// 
			this.Controls.Add(this.pnlContentPage);
			this.Controls.Add(this.pnlRightEdgeSpacing);
			this.Controls.Add(this.pnlLeftEdgeSpacing);
			this.Controls.Add(this.pnlBottomEdgeSpacing);
			this.Controls.Add(this.pnlTopEdgeSpacing);
			this.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Name = "WizardContentHost";
			this.Size = new System.Drawing.Size(528, 424);
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.OnHelpRequested);
			this.ResumeLayout(false);

		}
		#endregion Component Designer generated code

		private void OnHelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			if( HelpRequestedEvent != null)
			{
				HelpRequestedEvent( sender, hlpevent);

				// Help is marked handled only when a subscriber exists; otherwise it propagates to
				// the parent.
				hlpevent.Handled = true;
			}
		}
		
	}
}
