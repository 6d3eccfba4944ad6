using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Sage.Windows.Forms;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// The RequiredControlEntryExtender class is an extender class that allows 
	/// developers to require entry in one or more controls prior to permitting 
	/// a user to move outside of a composition of controls on a form.  Use 
	/// an instance of this class in this way:
	/// 
	///		1)	Declare one instance of this class (for the entire form) and
	///			establish default property values for user messaging.
	///			
	///			
	///		2)	For each control you wish to require entry in, use the Required
	///			[extended] property field in the Properties window and set its
	///			value to 'true'.
	///		
	///		
	///		3)	Assign the collection of super target controls to the SuperTargetControls
	///			property.  Recommended use is to only specify 
	///			those controls that indeed dictate whether a user should be able to uncover
	///			required controls without entering required text:  Such as Cancel, Help, etc. 
	///			A super target control is one that, when in possession of keyboard focus, 
	///		    will allow the complete set of required controls to be uncovered successfully.
	///		    
	///		    
	///		4)	Insert a call to method SetHostControl() in the form or user control's constructor
	///			giving the host control of required controls on which to supervise user input.
	/// 
	/// The extender will then permit a user to move freely from a required entry
	/// control to another, or to move outside of the required entry controls if super
	/// target control is of input focus.  If user moves outside of the required entry
	/// controls, the class will warn the user until s/he either enters text in all the
	/// required controls or sets focus to a 'super target' control.
	/// </summary>
	[ProvideProperty("Required", typeof(Control))]
	public class RequiredControlEntryExtender : System.ComponentModel.Component, System.ComponentModel.IExtenderProvider
	{
		/// <summary>
		/// Key is the control and value the Required flag; a control set to false stays in the
		/// table and stays hooked.
		/// </summary>
		private Hashtable _htRequired;								// Required property values on a per-control (key) basis
		private Color _requiredTintingColor;						// Color applied to backgrounds of entry fields that are required
		private Color _defaultEnabledTintingColor;					// Initial color (Enabled==true) applied to backgrounds of entry fields that are required
		private Color _defaultDisabledTintingColor;					// Initial color (Enabled==false) applied to backgrounds of entry fields that are required
		private string _requiredErrorMessage;						// Message displayed to user when a Required field is omitted
		private string _requiredErrorMessageTitle;					// Message title displayed along with the required error message
		private MessageBoxButtons _requiredErrorMessageButtons;		// Buttons that the error messagebox should contain
		private MessageBoxIcon _requiredErrorMessageIcon;			// Icon that the error messagebox should contain
		private ICollection _collectionSuperTargetControls;			// Collection of controls by which user can escape required entry controls while missing required entries
		private ArrayList	_collectionRequiredControls;			// Collection of controls that are required for entry
		/// <summary>
		/// Holds the control to refocus when the deferred error is shown on the next Enter, or the
		/// control whose own error already covers the failure.
		/// </summary>
		private Control		_FailedValidateAllControl;				// Control outside of _collectionRequiredControls in dire need of recent validation
		/// <summary>
		/// While true, FailedValidate reports success for every control, so the form never blocks
		/// twice; ctrl_Enter clears it.
		/// </summary>
		private bool		_displayErrorOnActivate;				// Flag that defers display of error upon return to host form/control
		/// <summary>
		/// Values are the CancelEventArgs of each control's latest Validating, or null after
		/// ClearResults; a null value means no result since the last host check.
		/// </summary>
		private Hashtable	_recentResults;							// Specifies whether a recent Validate() has failed {control (key), bool (value)}

		/// <summary>
		/// Constructor
		/// </summary>
		public RequiredControlEntryExtender()
		{
			_recentResults				= new Hashtable();
			_htRequired					= new Hashtable();
			_collectionRequiredControls	= new ArrayList();
			_defaultEnabledTintingColor	= Control.DefaultBackColor;
			_defaultDisabledTintingColor= Control.DefaultBackColor;
			_requiredTintingColor		= Color.LightYellow;
			_requiredErrorMessage		= "You have left a required field empty. Enter information in this field in order to move on.";
			_requiredErrorMessageTitle	= "Required Fields Missing";
			_requiredErrorMessageButtons= MessageBoxButtons.OK;
			_requiredErrorMessageIcon	= MessageBoxIcon.Error;
		}
		
		#region Property: 'Required'
		/// <summary>
		/// Indicates whether the specified control requires entry prior to permitting a user
		/// to move on.
		/// </summary>
		/// <param name="control">Control for which value should be obtained</param>
		/// <returns>True if required, false otherwise</returns>
		public bool GetRequired(Control control)
		{
			return (_htRequired != null && _htRequired.Contains(control) && (bool)_htRequired[control]);
		}
		
		/// <summary>
		/// Sets a control's required status.  If required, a control is forced into a 
		/// tinted state. (The colors that comprise the tint may be manipulated with
		/// properties to this class.)
		/// </summary>
		/// <param name="control">Control for which value is to be set</param>
		/// <param name="value">Value to which to set the given control</param>
		public void SetRequired(Control control, bool value)
		{
			if (_htRequired != null)
				_htRequired[control] = value;

			// Defaults are captured before tinting; in the other order the tint would be
			// remembered as the control's own color.
			InitializeControlBackColor(control);
			SetControlBackColor(control);

			// The control list doubles as a guard, so handlers are attached only once however
			// often Required is set.
			if (!_collectionRequiredControls.Contains(control))
			{
				// Connect event handlers only for controls listed as required controls
				control.Validating	  += new CancelEventHandler(OnValidating);
				control.EnabledChanged+= new EventHandler(OnEnabledChanged);
				control.BackColorChanged+= new EventHandler(control_BackColorChanged);

				// Remember the control as being one that has had required property set
				_collectionRequiredControls.Add( control );
			}
		}

		/// <summary>
		/// Sets the control to host our behavior on entry of the host form.
		/// Sets the passed control's enter and validating events
		/// to our event handlers, so that we can participate in the validation checks
		/// for the host form.
		/// Recursively listens to the validating events of all children of ctrl, and their children,
		/// etc, so that our control is completely enmeshed in the validation events for all controls
		/// in the ctrl argument.
		/// </summary>
		/// <param name="ctrl">The host form whose controls we hook into.</param>
		public void SetHostControl(Control ctrl)
		{
			// Enter shows any error deferred by SetInvalidControl or ValidateAllControls once
			// focus comes back to the host.
			ctrl.Enter += new EventHandler(ctrl_Enter);
			ctrl.Validating += new CancelEventHandler(OnValidateAllControls);

			// Only children present when this runs are hooked; controls added to the host later
			// record no Validating results.
			Listen(ctrl);

		}
		#endregion Property: 'Required'

		#region Property: 'RequiredTintingColor'
		/// <summary>
		/// Color whereby required control will be tinted when required status is set to
		/// 'true'.  Default color will be LightYellow.
		/// </summary>
		public Color RequiredTintingColor
		{
			get { return _requiredTintingColor; }
			set { _requiredTintingColor = value; }
		}
		#endregion Property: 'RequiredTintingColor'
		#region Property: 'RequiredErrorMessage'
		/// <summary>
		/// Message to display to user when a required control is left empty.
		/// </summary>
		public string RequiredErrorMessage
		{
			get { return _requiredErrorMessage; }
			set { _requiredErrorMessage = value; }
		}
		#endregion Property: 'RequiredErrorMessage'
		#region Property: 'RequiredErrorMessageTitle'
		/// <summary>
		/// Caption to display with the messagebox of mandatory required field error(s).
		/// </summary>
		public string RequiredErrorMessageTitle
		{
			get { return _requiredErrorMessageTitle; }
			set { _requiredErrorMessageTitle = value; }
		}
		#endregion Property: 'RequiredErrorMessageTitle'
		#region Property: 'RequiredErrorMessageIcon'
		/// <summary>
		/// Icon of the required field error message box
		/// </summary>
		public MessageBoxIcon RequiredErrorMessageIcon
		{
			get { return _requiredErrorMessageIcon; }
			set { _requiredErrorMessageIcon = value; }
		}
		#endregion Property: 'RequiredErrorMessageIcon'
		#region Property: 'SuperTargetControls'
		/// <summary>
		/// Collection of controls that allow a user to leave the host control's zone of 
		/// required controls.  Normally, these are 'Abort', 'Help', and 'Close' type buttons.
		/// </summary>
		public ICollection SuperTargetControls
		{
			get { return _collectionSuperTargetControls; }
			set { _collectionSuperTargetControls = value; }
		}
		/// <summary>
		/// Iterative function that determines whether any super target control has focus.
		/// </summary>
		/// <returns>True if a super target control has focus, false otherwise.</returns>
		public bool SuperTargetControlHasFocus()
		{
			if (SuperTargetControls != null)
			{
				// Focus is tested, so a super target reached by mouse or mnemonic must
				// already hold focus when validation runs; SuperTargetButton takes focus for this.
				// Mono validates before it moves the focus, when the target is already its
				// container's active control, so that counts as focus too.
				foreach (object ctrl in SuperTargetControls)
				{
					Control theCtrl = ctrl as Control;
					if (theCtrl != null && (theCtrl.Focused || (theCtrl.GetContainerControl() != null && theCtrl.GetContainerControl().ActiveControl == theCtrl)))
						return true;
				}
			}
			return false;
		}
		#endregion Property: 'SuperTargetControls'
		#region SetInvalidControl()
		/// <summary>
		/// Sets the control, that is not in our list of managed required controls, that was recently validated
		/// and discovered to be invalid.
		/// This category of controls is controls that don't [explicitly] participate in the Required protocol,
		/// such as the ExceptionButton control, that is not actually a required control.
		/// 
		/// This is meant to forestall the standard error reporting for required controls when a control
		/// is NOT registered (via the Required property) as a required control,
		/// and that control causes OUR controls to fail required validation.
		/// 
		/// This sets our form so that it will only pop up the expected error message when it is reactivated,
		/// and will not pop it up at this time.
		/// </summary>
		/// <param name="ctrl"></param>
		public void SetInvalidControl(Control ctrl)
		{
			_FailedValidateAllControl = ctrl;
			_displayErrorOnActivate = true;
		}
		#endregion SetInvalidControl()
		#region ValidateAllControls()
		/// <summary>
		/// This function can be called to initiate validation of all required controls
		/// owned by this extender.  It serves the same function as the host's validating handler except
		/// that it can be called at any time, by the host form.
		/// Returns true if all fields are valid, false otherwise.
		/// If the function returns false, the extender will have set the host form up 
		/// to participate properly when its enabled (ie., present the error message, take focus, etc).
		/// </summary>
		public bool ValidateAllControls()
		{
			bool bDeferred = _displayErrorOnActivate;
			_displayErrorOnActivate = false;
			foreach (Control ctrl in _collectionRequiredControls)
			{
				// Hidden controls are included here and no message is shown; the message waits for
				// the host's next Enter.
				if (FailedValidate(ctrl, false, false))
				{
					_FailedValidateAllControl = ctrl;
					_displayErrorOnActivate = true;
					return false;
				}
			}
			_displayErrorOnActivate = bDeferred;
			return true;
		}
		#endregion ValidateAllControls()
		#region Event handlers
		/// <summary>
		/// This event handler receives the Validating event of the controls which are
		/// in the host's supervision.  On this event, This handler is called several times per
		/// control player.
		/// </summary>
		/// <param name="sender">Control that received the event.</param>
		/// <param name="e">System's cancel event args</param>
		private void OnValidateAllControls(object sender, CancelEventArgs e)
		{
			// With no child Validating since the last check, the host check is skipped so the
			// error does not show without cause.
			if (!RecentResultsAvailable())
				return;

			// Gather up the errors.
			foreach (object o in _recentResults.Keys)
			{
				// Any child that cancelled its own Validating cancels the host, so the host's
				// required scan runs only when all children passed.
				if (_recentResults[o] != null && ((CancelEventArgs)_recentResults[o]).Cancel)
					e.Cancel = true;
			}

			// Results are cleared before the scan so the next host check needs fresh child
			// results.
			ClearResults();

			if (!e.Cancel)		// if not, then all controls have not gotten validating events yet.
			{
				foreach (Control control in _collectionRequiredControls)
				{
					// The first failing control in registration order takes focus and the scan
					// stops, so only one message shows per check.
					if (FailedValidate(control, true, true))	// validate visible controls only, show error
					{
						_FailedValidateAllControl = control;
						control.Focus();
						e.Cancel = true;
						return;
					}
				}
			}
		}

		/// <summary>
		/// This event handler receives the Validating event of this Required extender's controls.
		/// 
		/// This is here to cover the boundary case where the last control in a host control is validated 
		/// and it has failed.  In this case we are a Validating event handler for a control that is being 
		/// canceled, and our event trigger for the host does not get called properly.  To counter that, 
		/// we need to handle the case where a single required control fails, and we need to present the 
		/// required field missing error.
		/// 
		/// This method hooks into the Validating event and cancels the notification that event, 
		/// if the control fails validation.  We don't really want this to happen, since it causes the user 
		/// to hang on the control on which the error occurred.  But it does occasionally (very rarely) cause 
		/// a 'hang' for the user.  
		/// 
		/// In general, the form level validation [OnValidateAllControls() method] gets called, and the user is notified
		/// of a required field.
		/// </summary>
		/// <param name="sender">Control on which the event was triggered.</param>
		/// <param name="e">System's event args.</param>
		private void OnValidating(object sender, CancelEventArgs e)
		{
			// A cancel already set by another handler is kept, and the required check is skipped
			// so no second message appears.
			if (!e.Cancel)
				e.Cancel = FailedValidate((Control)sender, true, true);
		}



		/// <summary>
		/// This is to handle the scenaqrio where the required controls are OK, but an invalid, unregistered
		/// control causes our controls to fail validation.
		/// The result is generally an error box that does not contain error message from a required control
		/// that is not at all valid.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void RecordValidatingResult(object sender, CancelEventArgs e)
		{
			UpdateResults(sender, e);
		}

		/// <summary>
		/// This event handler, triggered after a required control has been enabled or disabled, 
		/// repaints the control's backcolor.
		/// </summary>
		/// <param name="sender">Control triggering the event (control's whose Enabled property has just changed)</param>
		/// <param name="e">System's event args</param>
		private void OnEnabledChanged(object sender, EventArgs e)
		{
			SetControlBackColor((Control)sender);
		}
		#endregion Event handlers
		#region Member functions

		private void InitializeControlBackColor(Control ctrl)
		{
			if (ctrl == null) return;
			bool bOriginalEnabledState			 = ctrl.Enabled;
			// The Enabled state is toggled to read the back color the control shows in each state;
			// every toggle raises EnabledChanged and may raise BackColorChanged on this control.
			ctrl.Enabled						 = true;	// Set Enabled=true
			// These defaults are shared by all required controls, so the last control set or
			// recolored decides the untinted color for every one of them.
			if (ctrl.BackColor != _requiredTintingColor)
				_defaultEnabledTintingColor = ctrl.BackColor;	// Remember this color in the Enabled state case
			ctrl.Enabled						 = false;	// Set Enabled=false
			_defaultDisabledTintingColor= ctrl.BackColor;	// Remember this color in the Disabled state case
			ctrl.Enabled						 = bOriginalEnabledState;
																				// Restore original state
		}

		/// <summary>
		/// Called in response to events that might require a color re-tinting
		/// to the given control.
		/// </summary>
		/// <param name="ctrl">Control for which the color must be reset/set.</param>
		private void SetControlBackColor(Control ctrl)
		{
			// Defensive check in case no control was passed in.
			if (ctrl == null) return;

			// The cast throws NullReferenceException for a control never passed to SetRequired,
			// because the table then returns null.
			if (ctrl.Enabled && (bool)_htRequired[ctrl])
			{
				ctrl.BackColor = _requiredTintingColor;
			}
			else
			{
				// A disabled required control is never tinted, so the tint only marks fields the
				// user can fill in.
				ctrl.BackColor = ctrl.Enabled ? _defaultEnabledTintingColor : _defaultDisabledTintingColor;
			}
		}

		/// <summary>
		/// When we receive validate events for our controls, we record the result here; only the
		/// most recent result is recorded.
		/// </summary>
		/// <param name="sender">The control on which the event, whose result we are recording, was triggered.</param>
		/// <param name="result">CancelEventArgs (field of event arg) of the validating method.</param>
		private void UpdateResults(object sender, CancelEventArgs result)
		{
			if (_recentResults.Contains(sender))
				_recentResults[sender] = result;
			else
				_recentResults.Add(sender, result);
		}

		/// <summary>
		/// Checks to see if any results from the validating method have been recorded.
		/// If not, we don't know the results of a Validating event, and should skip
		/// the confirmation, so that the error dialog does not show needlessly.
		/// </summary>
		/// <returns>True if some Validating event of our controls has taken place.
		/// False if not.</returns>
		private bool RecentResultsAvailable()
		{
			bool foundSomething = false;
			foreach (object o in _recentResults.Keys)
			{
				if (_recentResults[o] != null)
				{
					foundSomething = true;
					break;
				}
			}
			return foundSomething;
		}

		/// <summary>
		/// This method clears the past results (so that we know events have not 
		/// taken place yet).
		/// </summary>
		private void ClearResults()
		{
			Hashtable newTable = new Hashtable();
			foreach (object o in _recentResults.Keys)
			{
				// Keys are kept with null values so RecentResultsAvailable returns false until a
				// control validates again.
				newTable.Add(o, null);
			}
			_recentResults = newTable;
		}

		/// <summary>
		/// Completely listen for validating events of all controls contained
		/// in the host control.
		/// So, the host control may itself itself contains controls that are containers.
		/// We recursively descend the control tree.
		/// When we hit a control that actually contains controls, we call ourself with it,
		/// so we end up completely listening to all of the validating events in the tree.
		/// </summary>
		/// <param name="containerControl">The host control on which we will listen
		/// for controls, and their validating events.</param>
		private void Listen(Control containerControl)
		{
			foreach (Control ctrl in containerControl.Controls)
			{
				// Always want to record results of validating, whether required or not.
				ctrl.Validating += new CancelEventHandler(RecordValidatingResult);

				// Call Listen() recursively if the control is a container,
				// so that all validating events are listened to.
				if (ctrl.Controls.Count > 0)
					Listen(ctrl);
			}
		}

		/// <summary>
		/// This function checks to see if the passed control is validated, according to its
		/// required status, and whether its empty.
		/// If it is required, and empty, we display an error message to the user (The one that the developer
		/// initialized us with) if requested.
		/// </summary>
		/// <param name="ctrl">The control to check.</param>
		/// <param name="bValidateVisibleControlsOnly">Should we check for visible controls only (true)
		/// or pay attention to all controls (false).</param>
		/// <param name="bDisplayErrorMessage">If the required control is empty, do we display an error message to the user.</param>
		/// <returns>True if the control is required and empty; false otherwise.</returns>
		private bool FailedValidate(Control ctrl, bool bValidateVisibleControlsOnly, bool bDisplayErrorMessage)
		{
			// This prevents us from receiving valid events for the rest of the controls in the host.  We display the message, and don't
			// do anything else if the user tries to change controls by tabbing.
			if (_displayErrorOnActivate)
				return false;

			if (ctrl == null) return false;

			if (SuperTargetControlHasFocus())
				return false;
		
			// A disabled required control is never reported as empty.
			if ((bool)_htRequired[ctrl] && ctrl.Enabled)
			{
				// Text of only whitespace counts as empty, e.g. "   " fails.
				if ((!bValidateVisibleControlsOnly || ctrl.Visible) && (ctrl.Text == null || ctrl.Text.Trim().Length == 0))
				{
					if (bDisplayErrorMessage)
					{
						// This is to handle the boundary condition where the
						// last control that fails validation is a control that is not registered with
						// our Required extender.
						// 
						// We can determine that the control that failed validation is NOT required, if
						// the control is the same one that we were notified about via the SetInvalidControl()
						// method--the control that failed necessitating this call being invoked.
						// In that case, we notify the caller that the control failed, and let the host
						// control take care of displaying its own error--not this one.
						if (ctrl == _FailedValidateAllControl)
						{
							_FailedValidateAllControl = null;
							return true;
						}
						
						_FailedValidateAllControl = null;

						MessageBox.Show( _requiredErrorMessage,
							_requiredErrorMessageTitle,
							_requiredErrorMessageButtons,
							_requiredErrorMessageIcon);

					}
					return true;
				}
			}
			return false;
		}
		#endregion Member functions

		#region IExtenderProvider implementation

		/// <summary>
		/// This method indicates whether the targeted control can be extended by us.
		/// We can only be extenders of user interface controls.
		/// </summary>
		/// <param name="extendee">Control that is a candidate for this extender.</param>
		/// <returns>True if the object can be extended, false otherwise.</returns>
		public bool CanExtend(object extendee)
		{
			return extendee is Control;
		}
		#endregion IExtenderProvider implementation

		#region ctrl event sinks
		private void ctrl_Enter(object sender, EventArgs e)
		{
			if (_displayErrorOnActivate)
			{
				if (_FailedValidateAllControl != null)
					_FailedValidateAllControl.Focus();
				_displayErrorOnActivate = false;
				MessageBox.Show( _requiredErrorMessage,
					_requiredErrorMessageTitle,
					_requiredErrorMessageButtons,
					_requiredErrorMessageIcon);

			}
		}
		private void control_BackColorChanged(object sender, EventArgs e)
		{
			Control ctrl = (Control)sender;
			if (ctrl != null)
			{
				// A color change to the tint itself is ignored so the tint is never remembered as
				// the enabled default.
				if (ctrl.Enabled && ctrl.BackColor != _requiredTintingColor)
				{
					_defaultEnabledTintingColor = ctrl.BackColor;
				}
				if (!ctrl.Enabled)
				{
					_defaultDisabledTintingColor = ctrl.BackColor;
				}
			}
		}
		#endregion
	}
}
