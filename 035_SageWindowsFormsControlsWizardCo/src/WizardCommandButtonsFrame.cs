/*
 * Builds a wizard's bottom command bar of Back, Next, Finish, Finish Later, Close, Cancel and Help
 * buttons, each wrapped in its own right-docked panel, and relays their clicks outward as public
 * events. Real clicks arrive at the private OnClick_ handlers, which raise the matching event; the
 * Finish, Finish Later, Close and Cancel events get a fresh CancelEventArgs instead of the click's
 * EventArgs. The SimulateClick methods raise those same four events from code, but only after
 * checking that the button is visible and takes focus, leaving the outcome in e.Cancel. Hover and
 * enabled changes recolor button backgrounds through GlobalUIHelpers.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Sage.Windows.Drawing;

namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// These two attributes keep the control out of the toolbox and hide it from the designer.
	/// </summary>
	[ToolboxItem(false)]
	[DesignTimeVisible(false)]
	public class WizardCommandButtonsFrame : UserControl
	{
		#region Constructor

		/// <summary>
		/// InitializeComponent must run here first, since every property and handler below
		/// dereferences the button and panel fields it creates.
		/// </summary>
		public WizardCommandButtonsFrame()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		#endregion

		#region Public Events

		//
		// Events are triggered on each button's Click event and extracted 
		//	for listening by the WizardCommandButtonsControl object. This
		//	replaces the Visual Studio "Data Control Style" where this
		//	class's methods would be automatically overriden. In other
		//	words, you can't use WizardCommandButtonsFrame on it's own to
		//  execute your own methods; WizardCommandButtonsControl must be used.
		public event WizardCommandButtonsEventHandler BackButtonClickEvent;
		public event WizardCommandButtonsEventHandler NextButtonClickEvent;
		/// <summary>
		/// Finish Later, Finish, Close and Cancel listeners receive a CancelEventArgs, while Back,
		/// Next and Help listeners get the click's own EventArgs.
		/// </summary>
		public event WizardCommandButtonsCancelEventHandler FinishLaterButtonClickEvent;
		public event WizardCommandButtonsCancelEventHandler FinishButtonClickEvent;
		public event WizardCommandButtonsCancelEventHandler CloseButtonClickEvent;
		public event WizardCommandButtonsCancelEventHandler CancelButtonClickEvent;		
		public event WizardCommandButtonsEventHandler HelpButtonClickEvent;

		public event HelpEventHandler HelpRequestedEvent;
		/// <summary>
		/// Wired to this control's HelpRequested in InitializeComponent; Handled is set only when
		/// someone subscribes, so with no listener the request keeps bubbling to parent controls.
		/// </summary>
		private void OnHelpRequested(object sender, HelpEventArgs hlpevent)
		{
			// allow the form to show help if appropriate
			if (HelpRequestedEvent != null)
			{
				HelpRequestedEvent(sender, hlpevent);
				hlpevent.Handled = true;
			}
		}
		#endregion

		#region Public Methods

		public void SetButtonFlatStyle(FlatStyle style)
		{
			// The top-level children are the seven panels, so the recursive overload must descend
			// into them to reach the buttons.
			foreach (Control control in Controls)
			{
				this.SetButtonFlatStyle(control, style);
			}
			return;
		}
		
		//
		//WizardCommandButtons.WizardCancel as a base class
		//	does not emulate physical execution of the individual
		//	button click events.  This method will, however, directly 
		//	call the subscribed methods within WizardCommandButtonsControl.
		public void SimulateClickFinish(CancelEventArgs e)
		{
			// SimulateClickButton decides whether the event fires and leaves its verdict in
			// e.Cancel for the caller to read.
			this.SimulateClickButton(
				this.btnFinish, this.FinishButtonClickEvent, e);
			return;
		}		//SimulateClickFinish
		
		public void SimulateClickFinishLater(CancelEventArgs e)
		{
			this.SimulateClickButton(
				this.btnFinishLater, this.FinishLaterButtonClickEvent, e);
			return;
		}		//SimulateClickFinishLater
		
		public void SimulateClickCancel(CancelEventArgs e)
		{
			this.SimulateClickButton(
				this.btnCancel, this.CancelButtonClickEvent, e);
			return;
		}		//SimulateClickCancel
		
		public void SimulateClickClose(CancelEventArgs e)
		{
			this.SimulateClickButton(
				this.btnClose, this.CloseButtonClickEvent, e);
			return;
		}		//SimulateClickClose
		#endregion

		#region Public Readonly Properties

		// Properties for retrieving references to the actual Panel objects
		// that act as Containers for each button. These may be referenced
		// by user-written methods since the Containers are public.
		public Panel BackButtonContainer
		{
			get	{return this.pnlBack;}
		}
		public Panel NextButtonContainer
		{
			get {return this.pnlNext;}
		}
		public Panel FinishLaterButtonContainer
		{
			get {return this.pnlFinishLater;}
		}
		public Panel FinishButtonContainer
		{
			get {return this.pnlFinish;}
		}
		public Panel CancelButtonContainer
		{
			get {return this.pnlCancel;}
		}
		
		// Similar gettors to the above. The difference is that these 
		// return references to the Button controls directly rather than
		// their Container Panels; this is more useful to the 
		// WizardCommandButtonsControl class.
		public Button CancelButton
		{
			get
			{
				// InitializeComponent adds each button to its panel before the spacer, so the
				// button sits at index 0; if another control came first, the as cast would return
				// null rather than throw.
				if (this.pnlCancel.Controls.Count > 0)
				{
					return this.pnlCancel.Controls[0] as Button;
				}
				else
				{
					return null;
				}
			}
		}
		public Button NextButton
		{
			get
			{
				if (this.pnlNext.Controls.Count > 0)
				{
					return this.pnlNext.Controls[0] as Button;
				}
				else
				{
					return null;
				}
			}
		}
		public Button FinishButton
		{
			get
			{
				if (this.pnlFinish.Controls.Count > 0)
				{
					return this.pnlFinish.Controls[0] as Button;
				}
				else
				{
					return null;
				}
			}
		}
		
		public Button BackButton
		{
			get
			{
				if (this.pnlBack.Controls.Count > 0)
				{
					return this.pnlBack.Controls[0] as Button;
				}
				else
				{
					return null;
				}
			}
		}
		
		/// <summary>
		/// Close and Help are reachable only through their panels, and both panels start with
		/// Visible = false in InitializeComponent.
		/// </summary>
		public Panel CloseButtonContainer
		{
			get {return this.pnlClose;}
		}
		
		public Panel HelpButtonContainer
		{
			get {return this.pnlHelp;}
		}
		#endregion

		#region Public Properties

		// Properties for changing the text of a Command Button.
		public string AlternateTextForBackButton
		{
			// The Text is read and written directly, so an ampersand still marks the access key,
			// as in the default "&Back".
			get
			{
				return this.btnBack.Text;
			}
			set
			{
				this.btnBack.Text = value;
			}
		}
		
		public string AlternateTextForNextButton
		{
			get
			{
				return this.btnNext.Text;
			}
			set
			{
				this.btnNext.Text = value;
			}
		}
		
		public string AlternateTextForFinishButton
		{
			get
			{
				return this.btnFinish.Text;
			}
			set
			{
				this.btnFinish.Text = value;
			}
		}
		
		public string AlternateTextForFinishLaterButton
		{
			get
			{
				return this.btnFinishLater.Text;
			}
			set
			{
				this.btnFinishLater.Text = value;
			}
		}
		
		public string AlternateTextForCloseButton
		{
			get
			{
				return this.btnClose.Text;
			}
			set
			{
				this.btnClose.Text = value;
			}
		}
		
		public string AlternateTextForCancelButton
		{
			get
			{
				return this.btnCancel.Text;
			}
			set
			{
				this.btnCancel.Text = value;
			}
		}
		
		public string AlternateTextForHelpButton
		{
			get
			{
				return this.btnHelp.Text;
			}
			set
			{
				this.btnHelp.Text = value;
			}
		}
		#endregion

		#region "Private Events"
		
		// Corresponding event handlers for the button click events. The event handlers subsequently trigger public events
		// that allow other controls and forms to ultimately handle the events.
		private void OnClick_btnBack(object sender, System.EventArgs e)
		{
			if (this.BackButtonClickEvent != null)
			{
				this.BackButtonClickEvent(sender, e);
			}
			return;
		} //OnClick_btnBack

		private void OnClick_btnNext(object sender, System.EventArgs e)
		{
			if (this.NextButtonClickEvent != null)
			{
				this.NextButtonClickEvent(sender, e);
			}
			return;
		} //OnClick_btnNext

		private void OnClick_btnClose(object sender, System.EventArgs e)
		{
			if (this.CloseButtonClickEvent != null)
			{
				// A new CancelEventArgs with Cancel false replaces the click's EventArgs; nothing
				// reads Cancel after the listeners return, so a real click goes through whatever
				// they set.
				CancelEventArgs args = new CancelEventArgs(false);
				this.CloseButtonClickEvent(sender, args);
			}
			return;
		} //OnClick_btnClose		

		private void OnClick_btnFinishLater(object sender, System.EventArgs e)
		{
			if (this.FinishLaterButtonClickEvent != null)
			{
				CancelEventArgs args = new CancelEventArgs(false);
				this.FinishLaterButtonClickEvent(sender, args);
			}
			return;
		} //OnClick_btnFinishLater		

		private void OnClick_btnCancel(object sender, System.EventArgs e)
		{
			if (this.CancelButtonClickEvent != null)
			{
				CancelEventArgs args = new CancelEventArgs(false);
				this.CancelButtonClickEvent(sender, args);
			}
			return;
		} //OnClick_btnCancel

		private void OnClick_btnFinish(object sender, System.EventArgs e)
		{
			if (this.FinishButtonClickEvent != null)
			{
				CancelEventArgs args = new CancelEventArgs(false);
				this.FinishButtonClickEvent(sender, args);
			}
			return;
		} //OnClick_btnFinish
		
		private void OnClick_btnHelp(object sender, System.EventArgs e)
		{
			if (this.HelpButtonClickEvent != null)
			{
				this.HelpButtonClickEvent(sender, e);
			}
			return;
		} //OnClick_btnHelp
		
		private void OnButtonEnabledChanged(object sender, EventArgs e)
		{
			// Enabling or disabling resets the background to 212, 224, 243, the same color
			// InitializeComponent gives every button, clearing any hover color left behind.
			GlobalUIHelpers.SetButtonBackground(sender, 212, 224, 243);
		}

		private void OnButtonMouseHover(object sender, EventArgs e)
		{
			// Hover switches to 227, 144, 55 and MouseLeave restores the default, so the two
			// handlers work as a pair.
			GlobalUIHelpers.SetButtonBackground(sender, 227, 144, 55);
		}
		
		private void OnButtonMouseLeave(object sender, EventArgs e)
		{
			GlobalUIHelpers.SetButtonBackground(sender, 212, 224, 243);
		}
		#endregion

		#region "Event-Related Broadcasting Methods"
		
		private void SimulateClickButton(Button button, 
			WizardCommandButtonsCancelEventHandler eventHandler,
			CancelEventArgs e)
		{
			// A null argument is replaced by a local instance, so a caller passing null never sees
			// the outcome.
			if (e == null)
			{
				e = new CancelEventArgs();
			}

			// Visible is false when the button or any parent is hidden, so simulating Close while
			// pnlClose keeps its initial Visible = false is cancelled at once.
			e.Cancel = !button.Visible;
			
			//Make sure the button has focus.  Send a message which if not
			//	acted upon (Cancel = TRUE), will be ignored.
			if (e.Cancel == false)
			{
				// Focus returns false when the button cannot take focus, for example while
				// pnlFinish keeps its initial Enabled = false, and that also cancels:
				// SimulateClickFinish then ends with Cancel true and FinishButtonClickEvent never
				// fires.
				e.Cancel = !button.Focus();
			}

			//Send the notification to subscribing event handlers, otherwise
			//	the Wizard cannot recognize the user request to move forward.
			if ( (e.Cancel == false) && (eventHandler != null) )
			{
				// The button, not this frame, is passed as sender, matching what a real click
				// sends.
				eventHandler(button, e);
			}
			return;
		}		//SimulateClickButton
		#endregion

		#region Private Methods
		/// <summary>
		/// Private helper method to adjust 3D/Flat style.
		/// </summary>
		private void SetButtonFlatStyle(Control ctrl, FlatStyle style)
		{
			// A control with children is only descended into and never styled itself; only
			// childless Buttons get the style, and the empty spacer panels fall through untouched.
			if (ctrl.Controls.Count > 0)
			{
				foreach (Control control in ctrl.Controls)
				{
					this.SetButtonFlatStyle(control, style);
				}
			}
			else if (ctrl is Button)
			{
				((Button)ctrl).FlatStyle = style;
			}
			
			return;
		}
		#endregion

		#region Component Designer generated code
		/// <summary>
		/// Each button lives in the panel with the same suffix; the five spacer panels are 7 pixels
		/// wide and docked left, which is why buttons in the 82-wide panels start at x = 7, while
		/// Back and Next sit in 75-wide panels without spacers.
		/// </summary>
		private System.Windows.Forms.Button btnNext;
		private System.Windows.Forms.Button btnBack;
		private System.Windows.Forms.Button btnFinishLater;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnFinish;
		private System.Windows.Forms.Button btnHelp;
		private System.Windows.Forms.Panel pnlHelp;
		private System.Windows.Forms.Panel pnlFinish;
		private System.Windows.Forms.Panel pnlCancel;
		private System.Windows.Forms.Panel pnlFinishLater;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Panel pnlClose;
		private System.Windows.Forms.Panel pnlNext;
		private System.Windows.Forms.Panel pnlBack;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// The frame is 819 wide with 26 right padding, and right-docked panels stack from the last
		/// one added, so Help spans 711 to 793 (819 - 26), then Cancel at 629, Close at 547, Finish
		/// Later at 465, Finish at 383, Next at 308 and Back at 233. Each panel is 48 high: 12 top
		/// padding, 23 for the button, 13 bottom.
		/// </summary>
		private System.Windows.Forms.Panel pnlFinishSpacer;
		private System.Windows.Forms.Panel pnlHelpSpacer;
		private System.Windows.Forms.Panel pnlCancelSpacer;
		private System.Windows.Forms.Panel pnlCloseSpacer;
		private System.Windows.Forms.Panel pnlFinishLaterSpacer;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// InitializeComponent never assigns components, so it stays null and only base.Dispose
			// does work here.
			if( disposing && (components != null) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnNext = new System.Windows.Forms.Button();
			this.btnBack = new System.Windows.Forms.Button();
			this.btnFinishLater = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnFinish = new System.Windows.Forms.Button();
			this.btnHelp = new System.Windows.Forms.Button();
			this.pnlHelp = new System.Windows.Forms.Panel();
			this.pnlHelpSpacer = new System.Windows.Forms.Panel();
			this.pnlFinish = new System.Windows.Forms.Panel();
			this.pnlFinishSpacer = new System.Windows.Forms.Panel();
			this.pnlCancel = new System.Windows.Forms.Panel();
			this.pnlCancelSpacer = new System.Windows.Forms.Panel();
			this.pnlFinishLater = new System.Windows.Forms.Panel();
			this.pnlFinishLaterSpacer = new System.Windows.Forms.Panel();
			this.pnlClose = new System.Windows.Forms.Panel();
			this.btnClose = new System.Windows.Forms.Button();
			this.pnlCloseSpacer = new System.Windows.Forms.Panel();
			this.pnlNext = new System.Windows.Forms.Panel();
			this.pnlBack = new System.Windows.Forms.Panel();
			this.pnlHelp.SuspendLayout();
			this.pnlFinish.SuspendLayout();
			this.pnlCancel.SuspendLayout();
			this.pnlFinishLater.SuspendLayout();
			this.pnlClose.SuspendLayout();
			this.pnlNext.SuspendLayout();
			this.pnlBack.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnNext
			// 
			this.btnNext.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(212)), ((System.Byte)(224)), ((System.Byte)(243)));
			this.btnNext.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnNext.Dock = System.Windows.Forms.DockStyle.Top;
			this.btnNext.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnNext.Location = new System.Drawing.Point(0, 12);
			this.btnNext.Name = "btnNext";
			this.btnNext.TabIndex = 4;
			this.btnNext.Text = "&Next";
			this.btnNext.Click += new System.EventHandler(this.OnClick_btnNext);
			this.btnNext.EnabledChanged += new System.EventHandler(this.OnButtonEnabledChanged);
			this.btnNext.MouseHover +=new EventHandler(this.OnButtonMouseHover);
			this.btnNext.MouseLeave +=new EventHandler(this.OnButtonMouseLeave);
			// 
			// btnBack
			// 
			this.btnBack.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(212)), ((System.Byte)(224)), ((System.Byte)(243)));
			this.btnBack.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnBack.Dock = System.Windows.Forms.DockStyle.Top;
			this.btnBack.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnBack.Location = new System.Drawing.Point(0, 12);
			this.btnBack.Name = "btnBack";
			this.btnBack.Size = new System.Drawing.Size(80, 23);
			this.btnBack.TabIndex = 2;
			this.btnBack.Text = "&Back";
			this.btnBack.Click += new System.EventHandler(this.OnClick_btnBack);
			this.btnBack.EnabledChanged += new System.EventHandler(this.OnButtonEnabledChanged);
			this.btnBack.MouseHover +=new EventHandler(this.OnButtonMouseHover);
			this.btnBack.MouseLeave +=new EventHandler(this.OnButtonMouseLeave);
			// 
			// btnFinishLater
			// 
			this.btnFinishLater.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(212)), ((System.Byte)(224)), ((System.Byte)(243)));
			this.btnFinishLater.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnFinishLater.Dock = System.Windows.Forms.DockStyle.Top;
			this.btnFinishLater.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnFinishLater.Location = new System.Drawing.Point(7, 12);
			this.btnFinishLater.Name = "btnFinishLater";
			this.btnFinishLater.TabIndex = 9;
			this.btnFinishLater.Text = "Finish &Later";
			this.btnFinishLater.Click += new System.EventHandler(this.OnClick_btnFinishLater);
			this.btnFinishLater.EnabledChanged += new System.EventHandler(this.OnButtonEnabledChanged);
			this.btnFinishLater.MouseHover +=new EventHandler(this.OnButtonMouseHover);
			this.btnFinishLater.MouseLeave +=new EventHandler(this.OnButtonMouseLeave);
			// 
			// btnCancel
			// 
			this.btnCancel.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(212)), ((System.Byte)(224)), ((System.Byte)(243)));
			this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCancel.Dock = System.Windows.Forms.DockStyle.Top;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnCancel.Location = new System.Drawing.Point(7, 12);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 15;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.OnClick_btnCancel);
			this.btnCancel.EnabledChanged += new System.EventHandler(this.OnButtonEnabledChanged);
			this.btnCancel.MouseHover +=new EventHandler(this.OnButtonMouseHover);
			this.btnCancel.MouseLeave +=new EventHandler(this.OnButtonMouseLeave);
			// 
			// btnFinish
			// 
			this.btnFinish.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(212)), ((System.Byte)(224)), ((System.Byte)(243)));
			this.btnFinish.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnFinish.Dock = System.Windows.Forms.DockStyle.Top;
			this.btnFinish.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnFinish.Location = new System.Drawing.Point(7, 12);
			this.btnFinish.Name = "btnFinish";
			this.btnFinish.TabIndex = 7;
			this.btnFinish.Text = "F&inish";
			this.btnFinish.Click += new System.EventHandler(this.OnClick_btnFinish);
			this.btnFinish.EnabledChanged += new System.EventHandler(this.OnButtonEnabledChanged);
			this.btnFinish.MouseHover +=new EventHandler(this.OnButtonMouseHover);
			this.btnFinish.MouseLeave +=new EventHandler(this.OnButtonMouseLeave);
			// 
			// btnHelp
			// 
			this.btnHelp.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(212)), ((System.Byte)(224)), ((System.Byte)(243)));
			this.btnHelp.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnHelp.Dock = System.Windows.Forms.DockStyle.Top;
			this.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnHelp.Location = new System.Drawing.Point(7, 12);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.TabIndex = 18;
			this.btnHelp.Text = "&Help";
			this.btnHelp.Click += new System.EventHandler(this.OnClick_btnHelp);
			this.btnHelp.EnabledChanged += new System.EventHandler(this.OnButtonEnabledChanged);
			this.btnHelp.MouseHover +=new EventHandler(this.OnButtonMouseHover);
			this.btnHelp.MouseLeave +=new EventHandler(this.OnButtonMouseLeave);
			// 
			// pnlHelp
			// 
			this.pnlHelp.BackColor = System.Drawing.Color.Transparent;
			this.pnlHelp.Controls.Add(this.btnHelp);
			this.pnlHelp.Controls.Add(this.pnlHelpSpacer);
			this.pnlHelp.Dock = System.Windows.Forms.DockStyle.Right;
			this.pnlHelp.DockPadding.Bottom = 13;
			this.pnlHelp.DockPadding.Top = 12;
			this.pnlHelp.Location = new System.Drawing.Point(711, 0);
			this.pnlHelp.Name = "pnlHelp";
			this.pnlHelp.Size = new System.Drawing.Size(82, 48);
			this.pnlHelp.TabIndex = 16;
			this.pnlHelp.Visible = false;
			// 
			// pnlHelpSpacer
			// 
			this.pnlHelpSpacer.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlHelpSpacer.Location = new System.Drawing.Point(0, 12);
			this.pnlHelpSpacer.Name = "pnlHelpSpacer";
			this.pnlHelpSpacer.Size = new System.Drawing.Size(7, 23);
			this.pnlHelpSpacer.TabIndex = 17;
			// 
			// pnlFinish
			// 
			this.pnlFinish.BackColor = System.Drawing.Color.Transparent;
			this.pnlFinish.Controls.Add(this.btnFinish);
			this.pnlFinish.Controls.Add(this.pnlFinishSpacer);
			this.pnlFinish.Dock = System.Windows.Forms.DockStyle.Right;
			this.pnlFinish.DockPadding.Bottom = 13;
			this.pnlFinish.DockPadding.Top = 12;
			this.pnlFinish.Enabled = false;
			this.pnlFinish.Location = new System.Drawing.Point(383, 0);
			this.pnlFinish.Name = "pnlFinish";
			this.pnlFinish.Size = new System.Drawing.Size(82, 48);
			this.pnlFinish.TabIndex = 5;
			// 
			// pnlFinishSpacer
			// 
			this.pnlFinishSpacer.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlFinishSpacer.Location = new System.Drawing.Point(0, 12);
			this.pnlFinishSpacer.Name = "pnlFinishSpacer";
			this.pnlFinishSpacer.Size = new System.Drawing.Size(7, 23);
			this.pnlFinishSpacer.TabIndex = 6;
			// 
			// pnlCancel
			// 
			this.pnlCancel.BackColor = System.Drawing.Color.Transparent;
			this.pnlCancel.Controls.Add(this.btnCancel);
			this.pnlCancel.Controls.Add(this.pnlCancelSpacer);
			this.pnlCancel.Dock = System.Windows.Forms.DockStyle.Right;
			this.pnlCancel.DockPadding.Bottom = 13;
			this.pnlCancel.DockPadding.Top = 12;
			this.pnlCancel.Location = new System.Drawing.Point(629, 0);
			this.pnlCancel.Name = "pnlCancel";
			this.pnlCancel.Size = new System.Drawing.Size(82, 48);
			this.pnlCancel.TabIndex = 13;
			// 
			// pnlCancelSpacer
			// 
			this.pnlCancelSpacer.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlCancelSpacer.Location = new System.Drawing.Point(0, 12);
			this.pnlCancelSpacer.Name = "pnlCancelSpacer";
			this.pnlCancelSpacer.Size = new System.Drawing.Size(7, 23);
			this.pnlCancelSpacer.TabIndex = 14;
			// 
			// pnlFinishLater
			// 
			this.pnlFinishLater.BackColor = System.Drawing.Color.Transparent;
			this.pnlFinishLater.Controls.Add(this.btnFinishLater);
			this.pnlFinishLater.Controls.Add(this.pnlFinishLaterSpacer);
			this.pnlFinishLater.Dock = System.Windows.Forms.DockStyle.Right;
			this.pnlFinishLater.DockPadding.Bottom = 13;
			this.pnlFinishLater.DockPadding.Top = 12;
			this.pnlFinishLater.Location = new System.Drawing.Point(465, 0);
			this.pnlFinishLater.Name = "pnlFinishLater";
			this.pnlFinishLater.Size = new System.Drawing.Size(82, 48);
			this.pnlFinishLater.TabIndex = 8;
			// 
			// pnlFinishLaterSpacer
			// 
			this.pnlFinishLaterSpacer.BackColor = System.Drawing.Color.Transparent;
			this.pnlFinishLaterSpacer.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlFinishLaterSpacer.DockPadding.Bottom = 13;
			this.pnlFinishLaterSpacer.DockPadding.Top = 12;
			this.pnlFinishLaterSpacer.Location = new System.Drawing.Point(0, 12);
			this.pnlFinishLaterSpacer.Name = "pnlFinishLaterSpacer";
			this.pnlFinishLaterSpacer.Size = new System.Drawing.Size(7, 23);
			this.pnlFinishLaterSpacer.TabIndex = 17;
			// 
			// pnlClose
			// 
			this.pnlClose.BackColor = System.Drawing.Color.Transparent;
			this.pnlClose.Controls.Add(this.btnClose);
			this.pnlClose.Controls.Add(this.pnlCloseSpacer);
			this.pnlClose.Dock = System.Windows.Forms.DockStyle.Right;
			this.pnlClose.DockPadding.Bottom = 13;
			this.pnlClose.DockPadding.Top = 12;
			this.pnlClose.Location = new System.Drawing.Point(547, 0);
			this.pnlClose.Name = "pnlClose";
			this.pnlClose.Size = new System.Drawing.Size(82, 48);
			this.pnlClose.TabIndex = 10;
			this.pnlClose.Visible = false;
			// 
			// btnClose
			// 
			this.btnClose.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(212)), ((System.Byte)(224)), ((System.Byte)(243)));
			this.btnClose.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnClose.Dock = System.Windows.Forms.DockStyle.Top;
			this.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnClose.Location = new System.Drawing.Point(7, 12);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 12;
			this.btnClose.Text = "Close";
			this.btnClose.Click += new System.EventHandler(this.OnClick_btnClose);
			this.btnClose.EnabledChanged += new System.EventHandler(this.OnButtonEnabledChanged);
			this.btnClose.MouseHover +=new EventHandler(this.OnButtonMouseHover);
			this.btnClose.MouseLeave +=new EventHandler(this.OnButtonMouseLeave);
			// 
			// pnlCloseSpacer
			// 
			this.pnlCloseSpacer.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlCloseSpacer.Location = new System.Drawing.Point(0, 12);
			this.pnlCloseSpacer.Name = "pnlCloseSpacer";
			this.pnlCloseSpacer.Size = new System.Drawing.Size(7, 23);
			this.pnlCloseSpacer.TabIndex = 11;
			// 
			// pnlNext
			// 
			this.pnlNext.BackColor = System.Drawing.Color.Transparent;
			this.pnlNext.Controls.Add(this.btnNext);
			this.pnlNext.Dock = System.Windows.Forms.DockStyle.Right;
			this.pnlNext.DockPadding.Bottom = 13;
			this.pnlNext.DockPadding.Top = 12;
			this.pnlNext.Location = new System.Drawing.Point(308, 0);
			this.pnlNext.Name = "pnlNext";
			this.pnlNext.Size = new System.Drawing.Size(75, 48);
			this.pnlNext.TabIndex = 3;
			// 
			// pnlBack
			// 
			this.pnlBack.BackColor = System.Drawing.Color.Transparent;
			this.pnlBack.Controls.Add(this.btnBack);
			this.pnlBack.Dock = System.Windows.Forms.DockStyle.Right;
			this.pnlBack.DockPadding.Bottom = 13;
			this.pnlBack.DockPadding.Top = 12;
			this.pnlBack.Location = new System.Drawing.Point(233, 0);
			this.pnlBack.Name = "pnlBack";
			this.pnlBack.Size = new System.Drawing.Size(75, 48);
			this.pnlBack.TabIndex = 1;
			// 
			// WizardCommandButtonsFrame
			// 
			this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(223)), ((System.Byte)(219)), ((System.Byte)(217)));
			this.Controls.Add(this.pnlBack);
			this.Controls.Add(this.pnlNext);
			this.Controls.Add(this.pnlFinish);
			this.Controls.Add(this.pnlFinishLater);
			this.Controls.Add(this.pnlClose);
			this.Controls.Add(this.pnlCancel);
			this.Controls.Add(this.pnlHelp);
			this.DockPadding.Right = 26;
			this.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Name = "WizardCommandButtonsFrame";
			this.Size = new System.Drawing.Size(819, 48);
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.OnHelpRequested);
			this.pnlHelp.ResumeLayout(false);
			this.pnlFinish.ResumeLayout(false);
			this.pnlCancel.ResumeLayout(false);
			this.pnlFinishLater.ResumeLayout(false);
			this.pnlClose.ResumeLayout(false);
			this.pnlNext.ResumeLayout(false);
			this.pnlBack.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
