using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using System.Reflection;
using Sage.AOF;

using Syncfusion.Windows.Forms.Tools;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// .NET validation fails us when it comes to controls on top of panels on top of controls.
	/// Because of this failure to notify validating controls properly and prevent clicks or
	/// events from occuring when the validating control fails validation, we require this agent. Set
	/// the TargetForm to be the base form on which your user controls are created.  Then activate
	/// this agent to ensure validation amongst the various controls on the form works as expected.
	/// </summary>
	[
		Description(".NET validation fails us when it comes to controls on top of panels on top of controls. Because of this failure to notify validating controls properly and prevent clicks or events from occuring when the validating control fails validation, we require this agent. Set the TargetForm to be the base form on which your user controls are created.  Then activate this agent to ensure validation amongst the various controls on the form works as expected."),
		CategoryAttribute("Presentation")
	]
	public partial class ValidationControlAgent : Sage.AOF.Agent , System.Windows.Forms.IMessageFilter
	{
		#region Variables Declaration

		/// <summary>
		/// Win32 mouse message identifiers compared against Message.Msg in PanelClick; each value
		/// must match the Windows definition or clicks pass unfiltered.
		/// </summary>
		public const int WM_LBUTTONDOWN = 513; 
		public const int WM_LBUTTONUP = 514;
		public const int WM_LBUTTONDBLCLK = 515; 
		public const int WM_RBUTTONDOWN = 516; 
		public const int WM_RBUTTONUP = 517; 
		public const int WM_RBUTTONDBLCLK = 518; 
		
		/// <summary>
		/// Must be set through TargetForm before activation, since OnActivate walks its control
		/// tree and a null form throws there.
		/// </summary>
		private Form _form = null;			//The base form of the application.
		private Control _activeControl = null;		//The last control receiving focus.
		/// <summary>
		/// Set when the click target is a UserControl, so the next click that resolves to the same
		/// control can stand in for the focused child inside it.
		/// </summary>
		private Control _childControl = null;		//A holder for a child control possibly receiving focus.
		/// <summary>
		/// Maps each hooked control to the Click delegate it had before hooking, so the original
		/// handler can be run after validation passes and restored on dispose.
		/// </summary>
		private Hashtable _ControlClickEvents = new Hashtable();		//The delegates.
		/// <summary>
		/// Key is a control and Value is expected to be CancelEventArgs; AlreadyValidated consumes
		/// and clears it after one use.
		/// </summary>
		private DictionaryEntry _lastResult = new DictionaryEntry();	//Result information from last click or enter event.
		/// <summary>
		/// Raised for the whole of FireValidation so other handlers can tell an agent-driven
		/// validation from a normal one.
		/// </summary>
		private bool _validating = false;			//True if we're in a validating event.
		private ArrayList _allowRClicks =  new ArrayList();
		private ArrayList _allowLClicks =  new ArrayList();
		/// <summary>
		/// Every handler returns early while this is false, so events arriving before activation or
		/// after dispose run without interference.
		/// </summary>
		private bool connected = false;			//True while the agent is linked to the form.

		#endregion // Variables Declaration

		#region Constructor 
		public ValidationControlAgent()
		{
		}

		#endregion // Constructor 

		#region Protected overrides

		/// <summary>
		/// The tree is linked before the message filter is added, so the filter never acts on
		/// panels whose children lack handlers; controls added to the form afterwards are not
		/// linked.
		/// </summary>
		protected override void OnActivate()
		{
			//Link this agent to the controls on the form.
			LinkToControl(_form);
			Application.AddMessageFilter(this);
			
			connected = true;
		}
		#endregion // protected overrides

		#region Public Properties
		/// <summary>
		/// This is the set of user controls that you wish to allow right clicks on.
		/// </summary>
		[
			Category("Agent Properties"),
			Description("This is the set of user controls that you wish to allow right clicks on.")
		]
		public ArrayList AllowRClicks
		{
			get
			{
				return _allowRClicks;
			}
			set
			{
				_allowRClicks = value;
			}
		}

		/// <summary>
		/// This is the set of user controls that you wish to allow left clicks on.
		/// </summary>
		[
			Category("Agent Properties"),
			Description("This is the set of user controls that you wish to allow left clicks on.")
		]
		public ArrayList AllowLClicks
		{
			get
			{
				return _allowLClicks;
			}
			set
			{
				_allowLClicks = value;
			}
		}

		/// <summary>
		/// The base form on which all user controls will rest.
		/// </summary>
		[
			Category("Agent Properties"),
			Description("The base form on which all user controls will rest.")
		]
		public Form TargetForm
		{
			get
			{
				return  _form;
			}
			set
			{
				_form = value;
			}
		}
		#endregion //Public Properties

		#region Class functions

		/// <summary>
		/// This is the handler for the control's click event.
		/// </summary>
		/// <param name="sender">The clicked control.</param>
		/// <param name="e">Event args.</param>
		private void c_Click(object sender, System.EventArgs e)
		{
			//If we're not connected respond to the original event.
			if (!connected)
				return;

			// Stays false when no validation runs, so the original click goes through by default.
			bool canceled = false;

			//If this is a checked result from validating we use that result
			bool result = AlreadyValidated(ref canceled);
				
			//Otherwise perform our validation chain now.
			if (!result)
				canceled = !FireValidation(sender);
			else 
			{
				//If we don't get a cancel marked on an already run event, we might need to move the current control 
				//focus up if focus is not currently on a "container control"
				if (!canceled)
				{
					//Try a parent control or return then perform the validation again.
					_activeControl = FindProperParent(_activeControl);
					// Runs a second validation against the container found above, because a
					// recorded result on a plain child may not have covered the enclosing
					// container.
					canceled = !FireValidation(sender);
				}
			}

			//The parent for this event didn't cancel should we procede with the orginal click
			// event.
			if (!canceled)
			{
				// Controls hooked with a plain += have no entry here, so d is null and c_Click is
				// the only handler run for them.
				Delegate d = (Delegate)_ControlClickEvents[sender];
				if (d != null)
					d.DynamicInvoke(new object[]	{sender,e});
			}
		}

		/// <summary>
		/// Respond to the LeaveControl event.
		/// </summary>
		private void c_LeaveControl(object sender, EventArgs e)
		{
			//If we're not connected don't do anything.
			if (!connected)
				return;
			
			//If this is a user control or panel we don't want it, because the actual controls are what
			//we want.
			if (!( sender is UserControl || sender is Panel || sender is GroupBox))
			{
				// Only leaf controls are remembered, because leaving a container also raises Leave
				// and would otherwise overwrite the real field.
				_activeControl = (Control)sender;

				// TD 6540 - Must recover the comboBox within the comboNumEdit
				// controls.  This test also suffices for the ScrollControl controls.
				if (_activeControl != null && _activeControl.Parent is ComboBoxBase)
					_activeControl = _activeControl.Parent;
			}
		}

		/// <summary>
		/// Respond to the KeyDown event.
		/// </summary>
		private void c_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			//If we're not connected don't do anything.
			if (!connected)
				return;
			
			//If this is a user control or panel we don't want it.
			if (!( sender is UserControl || sender is Panel))
			{
				_activeControl = (Control)sender;

				// TD 6540 - Must recover the comboBox within the comboNumEdit
				// controls.  This test also suffices for the ScrollControl controls.
				if (_activeControl != null && _activeControl.Parent is ComboBoxBase)
					_activeControl = _activeControl.Parent;
			}
		}

		/// <summary>
		/// Dispose cleans up.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			//Try not to disturb things that have already been disposed.
			if (connected)
			{
				// Removing the filter first stops panel clicks being swallowed once handlers have
				// been restored.
				Application.RemoveMessageFilter(this);
				connected = false;
				ResetControlClickEvents();
			}
		}

		/// <summary>
		/// Put the click event handler back the way we found it.
		/// </summary>
		private void ResetControlClickEvents()
		{
			// Only controls whose Click had a prior delegate are listed, so controls hooked with
			// += keep c_Click attached after dispose.
			foreach (Control c in _ControlClickEvents.Keys)
			{
				Control ctl = new Control();
				// EventClick is the static key Control uses in its private Events list; the
				// throwaway Control only supplies a type to reflect on.
				FieldInfo fi = ctl.GetType().GetField("EventClick", BindingFlags.NonPublic | BindingFlags.Static) ?? ctl.GetType().GetField("ClickEvent", BindingFlags.NonPublic | BindingFlags.Static); // Mono names the key ClickEvent
				object ob = fi.GetValue(ctl);
				PropertyInfo pi = ctl.GetType().GetProperty("Events", BindingFlags.NonPublic | BindingFlags.Instance);
				EventHandlerList evH = (EventHandlerList)pi.GetValue(c, null);
				// Writing the stored delegate back replaces c_Click entirely, leaving Click as it
				// was before activation.
				evH[ob] = (Delegate)_ControlClickEvents[c];
			}
		}

		/// <summary>
		/// Determine if this control is a valid ancestor of the form.
		/// </summary>
		private bool IsAncestor(Control c)
		{
			if 	(c == null)
				return false;
			// Checking the direct parent stops the walk one level early, so a control whose parent
			// is the form counts even if the form itself is not reached.
			if ((c == _form) || (c.Parent == _form))
				return true;

			return IsAncestor(c.Parent);
		}

		/// <summary>
		/// Returns an indicator to determine if this was a left or right click on a panel that shouldn't stop the
		/// click event.
		/// </summary>
		/// <param name="m">The window message.</param>
		/// <returns>bool to indicate if it was a click on a panel.</returns>
		private bool PanelClick(Message m)
		{
			bool result = false;
			try
			{
				// Returns null for windows not owned by a Windows Forms control, and such messages
				// are never blocked.
				Control c = Control.FromHandle(m.HWnd);

				//Don't process things that are not on this form or children in it. 
				//If we don't check the tool tip tries to process clicks.
                if (c != null && !IsAncestor(c))
                {
                    // Messages to windows outside the target form, such as tool tips, must pass
                    // through untouched.
                    result = false;
                }
                else if (c != null)
                {
                    //Handle Left Clicks
                    if (m.Msg == ValidationControlAgent.WM_LBUTTONDOWN 
                        || m.Msg == ValidationControlAgent.WM_LBUTTONUP || m.Msg == ValidationControlAgent.WM_LBUTTONDBLCLK)
                    {
                        // Returning true from the filter discards the message, so clicks on panels
                        // and populated user controls never reach them unless listed in
                        // AllowLClicks.
                        if (!AllowLClicks.Contains(c) && (c is Panel || ((c is UserControl) && (c.Controls.Count>0))))
                            result = true;
                    }
                    //Handle Right Clicks
                    else if (m.Msg == ValidationControlAgent.WM_RBUTTONDOWN 
                        || m.Msg == ValidationControlAgent.WM_RBUTTONUP || m.Msg == ValidationControlAgent.WM_RBUTTONDBLCLK)
                    {
                        if (!AllowRClicks.Contains(c))
                        {
                            if (c is Panel || ((c is UserControl) && (c.Controls.Count>0)))
                                result = true;
                        }
                    }
                }
			}
			catch {}

			return result;
		}

		/// <summary>
		/// Determine if this new control meets the criteria for a reaction to the click.
		/// </summary>
		/// <returns>true if the control meets the criteria.</returns>
		private bool MeetsCriteria(Control currentControl, ref Control newControl)
		{
			// A click on the user control recorded last time is replaced by the child found inside
			// it, so the container itself is not compared.
			if (newControl == currentControl)
				newControl = _childControl;

			//Determine if the control is clearly invalid and exit early.
			if (newControl == currentControl)
				return false;
			if (newControl == null)
				return false;
			if (currentControl == null)
				return false;
			// A user control is never validated against directly; its focused or pointed-at child
			// is stored for the next click instead.
			if (newControl is UserControl)
			{
				//We're going to need to know more about the control later.
				_childControl = GetFocusedControl(newControl);

				//Focused controls don't always give good results so
				//fall back if we can't get a good control.
				if (_childControl == null)
					_childControl = GetControlUnderPoint(_form, Cursor.Position);

				return false;
			} 
			if (newControl is Panel)
				return false;

			//Determine if the current control can cancel validating and exit early.
			if (currentControl.GetType().GetMethod("OnValidating", BindingFlags.Instance | BindingFlags.NonPublic) == null)
				return false;
			if (!newControl.CausesValidation)
				return false;

			//Find the container controls that would be affected by the click and exit early
			ContainerControl cc_from = FindParentContainerControl(currentControl);
			ContainerControl cc_to = FindParentContainerControl(newControl);
			// Moving within one ContainerControl is left to normal .NET validation, which handles
			// that case; only moves across containers are forced.
			if (cc_from == cc_to)
				return false;

			return true;
		}
	
		/// <summary>
		/// Determines if this control is a valid one to look at for the purposes of cancellation.
		/// </summary>
		/// <param name="control">Control to be checked.</param>
		/// <returns>The control or its nearest appropriate parent, otherwise null.</returns>
		private Control FindProperParent(Control control)
		{
			if (control == null)
				return null;
			// Syncfusion ScrollControl is treated as a container here so grid controls are
			// validated as a unit.
			if (control is ContainerControl || control is Syncfusion.Windows.Forms.ScrollControl)
				return control;

			return FindProperParent(control.Parent);
		}

		/// <summary>
		/// Recursively find a container control.
		/// </summary>
		/// <param name="control">The control to scan for a parent.</param>
		/// <returns>The parent control or null.</returns>
		private ContainerControl FindParentContainerControl(Control control)
		{
			if (control == null)
				return null;
			if (control is ContainerControl)
				return (ContainerControl)control;

			return FindParentContainerControl(control.Parent);
		}

		/// <summary>
		/// Drills down into the controls on our form for the currently focused control.
		/// </summary>
		/// <param name="newControl">Starting container.</param>
		/// <returns>The bottom most focused control.</returns>
		private Control GetFocusedControl(Control newControl)
		{
			//Is this the one
			if (newControl.Focused)
				return newControl;

			//Otherwise, check all the children
			foreach (Control c in newControl.Controls)
			{
				Control ci = GetFocusedControl(c);
				
				//Is this the one?
				if (ci != null)
					return ci;
			}

			//Must not be a focused child.
			return null;
		}

		/// <summary>
		/// This doesn't get the control directly under the point its al little confused. Its just an extra level
		/// off so instead i accept the control underneath that and scan for the control directly under it.
		/// </summary>
		/// <param name="fromControl">The base control to start scanning for controls.</param>
		/// <param name="screenPoint">The point on the screen to scan for controls at.</param>
		/// <returns>The control, if any directly under the point at the bottom of the controls tree.</returns>
		private Control GetControlUnderPoint(Control fromControl, Point screenPoint)
		{
			Control result = null;
			Point p = screenPoint;

			// Each level converts the original screen point into its own client coordinates, so
			// the screen point is passed down unchanged.
			p = fromControl.PointToClient(p);
			Control ci = fromControl.GetChildAtPoint(p);
			if (ci == null)
				return result;
			
			//Recursive sub-controls if possible
			if (ci.Controls.Count > 0)
			{
				Control c2 = GetControlUnderPoint(ci, screenPoint);
				if (c2 != null)
					result = c2;
			}
			else
				result = ci;

			return result;
		}

		/// <summary>
		/// Attaches click event handlers if necessary and records existing ones.
		/// </summary>
		/// <param name="c">Control that might need a click event handler.</param>
		private void FirstClickHandler(Control c)
		{
			//Record the old delegate for the event and replace it with the new one.
			Control ctl = new Control();
			FieldInfo fi = ctl.GetType().GetField("EventClick", BindingFlags.NonPublic | BindingFlags.Static) ?? ctl.GetType().GetField("ClickEvent", BindingFlags.NonPublic | BindingFlags.Static); // Mono names the key ClickEvent
			object ob = fi.GetValue(ctl);
			PropertyInfo pi = ctl.GetType().GetProperty("Events", BindingFlags.NonPublic | BindingFlags.Instance);
			EventHandlerList evH = (EventHandlerList)pi.GetValue(c, null);
			Delegate d = evH[ob];

			// Replacing the stored delegate in the Events list means only c_Click runs on Click,
			// and the original runs later only if validation passes.
			if (d != null)
			{
				//replace the Click event handler as to prevent it from firing.
				evH[ob] = new System.EventHandler(c_Click);
				//store the handler
				_ControlClickEvents.Add(c, d);
				return;
			}

			//This is a non-standard click event.  Register on it normally.
			c.Click += new System.EventHandler(c_Click);
		}
		
		/// <summary>
		/// Fire the validation events on the controls as required.
		/// </summary>
		/// <returns>true if nothing canceled.</returns>
		private bool FireValidation(object sender)
		{
			_validating =  true;
			bool result = true;

			try
			{
				//We (.net) don't handle the OnValidate event very well when it comes
				//to chaining controls and allowing the current control to cancel.
				if (_activeControl != null)
				{
					Control c = (Control)sender;

					// Only go on if we decide this is appropriate.	
					if (MeetsCriteria(_activeControl, ref c))
					{
						CancelEventArgs cea = ValidateChain(_activeControl);

						//Save the active control, so we know where to jump to on validation done.
						Control tempControl = _activeControl;
						
						//Clear the active control.
						_activeControl = null;

						//Handle the canceled or not canceled condition.
						if (cea.Cancel)
						{
							result = false;
							// Returning focus to the failing field is what keeps the user from
							// leaving it.
							tempControl.Focus();
						}
						else
						{
							// Dispatch the click event to the OnValidated handler.
							MethodInfo mi = tempControl.GetType().GetMethod("OnValidated", BindingFlags.Instance | BindingFlags.NonPublic);
							EventArgs ea = new EventArgs();
							// Raises Validated on the field by hand because the normal focus
							// change that would raise it has not happened.
							mi.Invoke(tempControl, new object[] {ea});
						}
					}
				}
			}
			catch
			{
				result = false;
			}
			
			_validating =  false;

			return result;
		}
			
		/// <summary>
		/// Walk a tree or form up and drop calls to OnValidating on them.
		/// </summary>
		/// <param name="control">The currently active control to begin at.</param>
		/// <returns>A cancel event argument with the cancel flag set to true if one cancels.</returns>
		private CancelEventArgs ValidateChain(Control control)
		{
			//Cancel event syles for the OnValidating called.
			CancelEventArgs cea = new CancelEventArgs(false);

			//Get a convient control for walking up the validating chain.
			Control nextControl = FindProperParent(control);

			try
			{
				//Drive the validating on the active control first.
				MethodInfo mi = control.GetType().GetMethod("OnValidating", BindingFlags.Instance | BindingFlags.NonPublic);
				mi.Invoke(control, new object[] {cea});

				//Drive the validating again on the parent control if !Cancel and Parent is a ContainerControl
				if (!cea.Cancel && nextControl != null)
				{
					// OnValidating is looked up on Control so it resolves for any container type
					// without a derived override.
					Control plainControl = new Control();
					mi = plainControl.GetType().GetMethod("OnValidating", BindingFlags.Instance | BindingFlags.NonPublic);
					mi.Invoke(nextControl, new object[] {cea});
				}
			}
			//Just in case something isn't right with things people are throwing.
            catch (Exception e) 
            {
                // is this wrapped in an exception with an inner exception?
                if (e.InnerException != null && e.InnerException is GridValidationException)
                    cea.Cancel = true; 
                else
                    throw;
            }

			return cea;
		}

		/// <summary>
		/// Link this agent to the user controls.
		/// </summary>
		/// <param name="c">A Control.</param>
		private void LinkToControl(Control c)
		{
			// Only controls that cause validation have their Click intercepted, while every
			// control still gets the focus-tracking handlers.
			if (c.CausesValidation)
				FirstClickHandler(c);

			// Children are linked recursively so controls nested in panels and user controls are
			// covered.
			if (c.Controls !=null && c.Controls.Count!=0)
			{
				foreach (Control ci in c.Controls)
					LinkToControl(ci);
			}

			c.Validating +=new CancelEventHandler(c_Validating);
			c.KeyDown += new KeyEventHandler(c_KeyDown);
			c.Leave += new System.EventHandler(c_LeaveControl);
		}

		/// <summary>
		/// Determine whether a validation result is already recorded for the active control.
		/// </summary>
		/// <param name="canceled">Receives whether that validation canceled.</param>
		/// <returns>true if a recorded result was used.</returns>
		private bool AlreadyValidated(ref bool canceled)
		{
			bool result = false;

			//If we've already validated on the new control, determine the results.
			if (_activeControl == _lastResult.Key && _activeControl !=null)
			{
				//If we were canceled give up on the control.
				if (_lastResult.Value != null && _lastResult.Value is CancelEventArgs)
				{
					canceled = ((CancelEventArgs)_lastResult.Value).Cancel;
					// A recorded cancel sends focus back to the field that failed.
					if (canceled)
						_activeControl.Focus();
				}
				
				//Destroy our earlier results.
				_lastResult = new DictionaryEntry();

				//that we can bail.
				result = true;
			}

			return result;
		}

		#endregion // Class functions
 
		#region IMessageFilter Members

		public bool PreFilterMessage(ref Message m)
		{
			// True swallows the message before any control sees it.
			return PanelClick(m);
		}

		#endregion
	}
}
