using System.Resources;
using System.Reflection;

using Sage.Diagnostics; 

namespace Sage.Business.CRE
{
	/// <summary>
	/// Helps with writing validation failures into the move journal
	/// </summary>
	internal class ValidationFailureHelper
	{
		// all validation failures are written into this section
		private ISectionWithLines _validationFailures = null;
		// description of the previous failure (that was written)
		private string _previousDescription = string.Empty ;
		// index of the last line written that pertained to a validation failure
		private int _index = 0 ;
		/// <summary>
		/// resourcemanager for internationalization
		/// </summary>
		private ResourceManager _resourceManager = null ;

		/// <summary>
		/// Creates a new ValidationFailureHelper object
		/// </summary>
		public ValidationFailureHelper(ISectionWithLines validationFailures) 
		{
			_validationFailures = validationFailures ;

			// setup the string resources
			_resourceManager = new ResourceManager("Sage.Business.CRE.StringTable", Assembly.GetExecutingAssembly());
		}

		/// <summary>
		/// Adds a validation failure
		/// </summary>
		public void AddFailure(string failureMessage, string description)
		{
			// do some error checking first
			ArgumentValidator.ValidateNonEmptyString(failureMessage,"failureMessage", GetType().Name);
			ArgumentValidator.ValidateNonEmptyString(description,"description", GetType().Name);

			// Assumes the section also implements ISection; the row count is read from it to find
			// where the failure line lands.
			ISection sectionAsISection = _validationFailures as ISection ;
			// if this is not the first line written, add a blank line
			if (sectionAsISection.GetRowCount() > 0)
				_validationFailures.AddBlankLine() ;
			// validation failures just report that it was invalid
			// context lines can be added later to describe where the failure occured
			string textString = string.Format(_resourceManager.GetString("FAILURE"), FormattingService.ModifyString(description, FormattingService.Modifier.NoroWrap), failureMessage) ;
			// Remember this line's position so that later context lines are inserted directly
			// above it.
			_validationFailures.AddLine(textString);

			// save off the description
			_previousDescription = description ;
			// save off the index of the line we just wrote
			_index = sectionAsISection.GetRowCount()-1 ;
		}

		/// <summary>
		/// Adds a context line above the validation failure message that says where in the move processing the failure occured
		/// </summary>
		public void AddContext(string description)
		{
			// do some error checking first
			ArgumentValidator.ValidateNonEmptyString(description,"description", GetType().Name);

			// build up the context string
			string textString = string.Format(_resourceManager.GetString("CONTEXT"), FormattingService.ModifyString(description, FormattingService.Modifier.NoroWrap), _previousDescription) ;
			// insert the context line above the failure
			_validationFailures.InsertLine(_index, textString) ;

			// save off the description
			_previousDescription = description ;
		}
	}
}
