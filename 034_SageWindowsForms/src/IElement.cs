/*
 * Declares the element contract shared by the UI and non-UI base classes: lifecycle calls that
 * each return a bool, an activated-once flag, a dirty flag, a description and an untyped
 * working-set reference.
 */
using Sage.AOF;

namespace Sage.Windows.Forms
{
	//=================================================================
	//
	// enum ElementDeactivationDirection
	//
	//=================================================================
	public enum ElementDeactivationDirection
	{		
		/// <summary>
		/// The aliases declared below reuse these values, so ToNext and eDirectionForward compare
		/// equal to Next.
		/// </summary>
		Next,
		Back,
		Closing,
		// Names of other versions (the wizard component's and the archive wizard's).
		ToNext = Next, ToPrevious = Back, OnFinish = Closing, eDirectionForward = Next
	}

	//=================================================================
	//
	// IElement
	//
	//=================================================================
	public interface IElement
	{
		/// <summary>
		/// True in the UserControl-based base class, false in the non-UI one.
		/// </summary>
		bool					IsDisplayElement {get;}
		bool					WasActivatedOnce{get; set;}
		bool					OneTimeInitialization();
		bool					OneTimePreActivate();
		bool					Activate();
		bool					Deactivate(ElementDeactivationDirection eDirection);
		bool					FinalDeactivate();

		string					Description {get; set;}
		bool					IsDirty {get; set;}
		/// <summary>
		/// Both base classes read this back with an "as WorkingSet" cast, which gives null for any
		/// other type.
		/// </summary>
		object					WorkingSetReferenceAsObject {get; set;}
	}

	//=================================================================
	//
	// IElementTitle
	//
	//=================================================================
	public interface IElementTitle
	{ 
		string					Title {get; set;}
	}
}
