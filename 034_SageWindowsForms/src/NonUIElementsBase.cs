using System;

using Sage.AOF;

namespace Sage.Windows.Forms
{
	//====================================================
	//
	// ELEMENTS BASE CLASS (non-UI)
	//
	//====================================================
	public abstract class NonUIElementsBase : IElement, IDisposable
	{
		/// <summary>
		/// Holds whatever object the constructor or the setter was given; no type check happens
		/// here, so a wrong type only shows up as null from WorkingSetReference().
		/// </summary>
		private object		_objConfigStoreRef	= null;
		/// <summary>
		/// Starts false; this class only stores the flag and never sets it itself, so whoever
		/// drives the steps must set it after the first activation.
		/// </summary>
		private bool		_bWasActivated		= false;
		//====================================================
		//
		// CTOR
		//
		//====================================================
		public NonUIElementsBase(object objReference)
		{
			this.WorkingSetReferenceAsObject = objReference;
		}

		/// <summary>
		/// Always false, which is how callers tell an invisible step from a UIElementsBase.
		/// </summary>
		public bool IsDisplayElement
		{
			get{return false;}
		}

		public bool WasActivatedOnce
		{
			get{return _bWasActivated;}
			set{_bWasActivated	= value;}
		}

		//====================================================
		//
		// ENSURE THAT ELEMENTS ARE NEVER CONSIDERED DIRTY - 
		// NOT SURE WHETHER WE'LL NEED THIS FOR ANYTHING
		//
		//====================================================
		public bool IsDirty
		{
			// Always false and the setter discards the value, so an invisible step can never hold
			// back navigation for unsaved changes.
			get{return false; }
			set{}
		}

		//====================================================
		//
		// IGNORE DESCRIPTION STRING
		//
		//====================================================
		public string Description
		{
			// Returns null rather than an empty string, so callers that show descriptions must
			// handle null for invisible steps.
			get{return null; }
			set{}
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
		// THIS IS HOW WE'RE CURRENTLY (06.25.03) IMPLEMENTING
		// OneTimeInitialization. THIS MAKES FOR A SIMPLER INTERFACE IMPL.
		//
		// LET THE CLASSES IMPLEMENTING THE INTERFACE ACTUALLY TURN AROUND AND
		// OVERRIDE THE "On_X_();" METHOD
		//
		//=================================================================
		public bool OneTimeInitialization()		{	return OnOneTimeInitialization();	}
		/// <summary>
		/// Each public interface method only forwards to its virtual On... counterpart; override
		/// those, not these, since these are not virtual.
		/// </summary>
		public bool OneTimePreActivate()		{	return OnOneTimePreActivate();		}
		public bool Activate()					{	return OnElementActivate();			}
		public bool Deactivate(ElementDeactivationDirection eDirection) {return OnElementDeactivate(eDirection);}
		public bool FinalDeactivate()			{	return OnElementFinalDeactivate();	}

		//====================================================
		//
		// DEFAULT RETURN TRUE ON ACTIVATE CALLS
		//
		//====================================================
		public virtual bool						OnElementActivate()          { return true; }
		/// <summary>
		/// The direction tells an override whether the step is left for Next, Back or Closing;
		/// returning false reports that leaving failed.
		/// </summary>
		public virtual bool						OnElementDeactivate(ElementDeactivationDirection eDirection)        {return true;}
		public virtual bool						OnElementFinalDeactivate()       {return true;}


		//=================================================================
		//
		// DEFAULT RETURN TRUE FOR  OneTimeInitialization,
		// DEFAULT RETURN TRUE FOR  OneTimePreActivate
		//
		//=================================================================

		public virtual bool						OnOneTimeInitialization()	{return true;}
		public virtual bool						OnOneTimePreActivate()		{return true;}

		//=================================================================
		//
		// CAN JUST CAST FOR PARTICULAR INTERFACE TYPE FROM AN OBJECT...
		//
		//=================================================================
		public virtual WorkingSet		WorkingSetReference()
		{
			// Yields null when the stored object is null or is not a WorkingSet, so callers must
			// check before use.
			return this.WorkingSetReferenceAsObject as WorkingSet;
		}
	


		/// <summary>
		/// Does nothing here; subclasses holding resources override it.
		/// </summary>
		public virtual void Dispose()
		{
		}

	}
}
