using System;

namespace Sage.Windows.Forms.CRE
{
	/// <summary>
	/// This interface is used to provide the hosting application with a way to set the appropriate
	/// Number of Entities, Entities Type, RecommendedMax and Criteria Description to be displayed 
	/// in the Review page of the Archive Wizard.
	/// </summary>
	public interface IReviewPage
	{
		/// <summary>
		/// Number of Entities.  this text will be
		/// concatenated with DataType (below) and the result will be displayed
		/// in the user interface as:
		/// "You have chosen to move %1 %2 for the following reason."
		/// </summary>
		int NumberOfEntities{get;}

		/// <summary>
		/// Type of data being moved.  this text will be concatenated with 
		/// NumberOfEntities (above) and the result will be displayed in the user
		/// interface as:
		/// "You have chosen to move %1 %2 for the following reason."
		/// </summary>
		string DataType{get;}

		/// <summary>
		/// A value &lt; 0 indicates that no RecommendedMax is to be specified to the user at this time
		/// Any generated text and instructions for warnings regarding RecommendedMax will be suppressed.
		/// 
		/// A value &gt; 0 is used to prompt the user with information regarding the customer's max
		/// recommended limits of a Movement.
		/// </summary>
		int RecommendedMax{get;}

		/// <summary>
		/// The criterion upon which the number of entities and type of entities are based.  This text
		/// will be enclosed in quotes and appended to the user information regarding the 
		/// data to be moved.  The rendered text in the user interface will be:
		/// "You have chosen to move %1 %2 for the following reason:  "%3"."
		/// </summary>
		string CriteriaDescription{get;}
	}
}
