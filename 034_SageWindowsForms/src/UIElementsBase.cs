using System.Windows.Forms;

using Sage.AOF;

namespace Sage.Windows.Forms
{
	//====================================================
	//
	// ELEMENTS BASE CLASS (UI)
	//
	//====================================================
	public class UIElementsBase : UserControl, IElement
	{
		/// <summary>
		/// Starts empty rather than null, unlike the invisible base, which returns null.
		/// </summary>
		private string		_sDescription			= "";
		private object		_objConfigStoreRef		= null;
		private bool		_bDirty					= false;
		/// <summary>
		/// Only stored here; the flow that runs the steps decides when it becomes true.
		/// </summary>
		private bool		_bWasActivatedOnce		= false;

		public UIElementsBase()
		{
		}

		/// <summary>
		/// The parameterless constructor leaves the reference null; this one sets it at once.
		/// </summary>
		public UIElementsBase(object objReference)
		{
			this.WorkingSetReferenceAsObject = objReference;
		}

		//====================================================
		//
		// CHECK FOR INHERITANCE FROM THIS CLASS
		//
		//====================================================
		public bool IsDisplayElement
		{
			// Always true; pairs with NonUIElementsBase returning false.
			get{return true;}
		}

		public bool WasActivatedOnce
		{
			get{return _bWasActivatedOnce;}
			set{_bWasActivatedOnce	= value;}
		}

		//====================================================
		//
		// DIRTY PROPERTY
		//
		//====================================================
		public bool	IsDirty
		{
			// Unlike the invisible base, this flag keeps whatever a subclass or caller sets, so
			// unsaved edits can be reported.
			get{ return _bDirty; }
			set{ _bDirty = value; }
		}

		//====================================================
		//
		// IElement interface:
		//
		//
		//====================================================
		public bool Activate()
		{
			return OnElementActivate();
		}

		public bool OneTimeInitialization()
		{
			return OnOneTimeInitialization();
		}

		public bool OneTimePreActivate()
		{
			return OnOneTimePreActivate();
		}

		public bool Deactivate(ElementDeactivationDirection eDirection)
		{
			return OnElementDeactivate(eDirection);
		}

		public bool FinalDeactivate()
		{
			return OnElementFinalDeactivate();
		}

		//====================================================
		//
		// DESCRIPTION TEXT PROPERTY
		//
		//====================================================
		public string		Description
		{
			get{ return _sDescription; }
			set{ _sDescription		= value; }
		}

		//=================================================================
		//
		// WORKING SET REFERENCE PROPERTY - THIS IS GENERALLY CAST TO A 
		// PARTICULAR INTERFACE TYPE
		//
		//=================================================================
		public object		WorkingSetReferenceAsObject
		{
			get{ return _objConfigStoreRef; }
			set{ _objConfigStoreRef		= value; }
		}

		//=================================================================
		//
		// CAN JUST CAST FOR PARTICULAR INTERFACE TYPE FROM AN OBJECT...
		//
		//=================================================================
		public virtual WorkingSet		WorkingSetReference()
		{
			// Null when nothing was stored or the object is not a WorkingSet.
			return this.WorkingSetReferenceAsObject as WorkingSet;
		}

		//=================================================================
		//
		// PREFERRED METHOD OF IMPLEMENTING THESE ROUTINES IS TO OVERRIDE
		// THESE METHODS SINCE IT IS SLIGHTLY SIMPLER TO CODE
		//
		//=================================================================
		public virtual bool					OnElementActivate()
		{	base.Visible = true;	return true;	}
		/// <summary>
		/// Overrides of activation should call the base version or set Visible themselves, because
		/// only the base makes the control visible.
		/// </summary>
		public virtual bool					OnElementDeactivate(ElementDeactivationDirection eDirection)				{return true;}
		public virtual bool					OnElementFinalDeactivate()		{return true;}

		//=================================================================
		//
		// DEFAULT RETURN TRUE FOR  OneTimeInitialization,
		// DEFAULT RETURN TRUE FOR  OneTimePreActivate
		//
		//=================================================================

		public virtual bool					OnOneTimeInitialization()	{return true;}
		public virtual bool					OnOneTimePreActivate()		{return true;}


		#region Events

		protected override void Dispose(bool disposing)
		{
			// Unhooking runs before the base dispose so the handler is detached while the control
			// still exists; removing a handler that was never added does nothing.
			UnRegisterEvents();
			base.Dispose(disposing);
		}

		protected virtual void RegisterEvents()
		{
			// Nothing in this class calls this, so subclasses must call it for OnVisibleChanged()
			// to ever run.
			this.VisibleChanged += new System.EventHandler(this.UIElementsBase_OnVisibleChanged);
		}

		protected virtual void UnRegisterEvents()
		{
			this.VisibleChanged -= new System.EventHandler(this.UIElementsBase_OnVisibleChanged);
		}

		//virtual method that derived classes can implement instead of using the VisibleChanged event directly
		protected virtual void OnVisibleChanged()
		{
		}

		//Base event handling for hooked up events
		private void UIElementsBase_OnVisibleChanged(object sender, System.EventArgs e)
		{
			// Fires on both show and hide; overrides check Visible to tell which.
			OnVisibleChanged();
		}

		#endregion
	}

}
