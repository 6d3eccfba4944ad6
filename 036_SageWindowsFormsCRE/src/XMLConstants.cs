/*
 * Holds the XML node names and absolute XPath-style paths used to read the wizard's definition.
 * Because these are const, their values are compiled into any code in this assembly that uses
 * them.
 */
using System;

namespace Sage.Windows.Forms.CRE
{
	/// <summary>
	/// Summary description for XMLConstants.
	/// </summary>
	internal struct XMLConstants
	{
		//Nodes
		internal const string ArchiveWizard = @"ArchiveWizard";
		internal const string DataTypes = @"DataTypes";
		internal const string Type = @"Type";
		/// <summary>
		/// This path is ArchiveWizard, DataTypes and Type joined with slashes, so renaming any of
		/// those nodes means changing this path too.
		/// </summary>
		internal const string PathToType = @"/ArchiveWizard/DataTypes/Type";
		internal const string Name = @"Name";
		internal const string Elements = @"Elements";
		internal const string CriteriaElements = @"CriteriaElements";
		internal const string PreprocessingElements = @"PreprocessingElements";
		internal const string WarningElement = @"WarningElement";
		/// <summary>
		/// This is PathToType with Elements appended.
		/// </summary>
		internal const string PathToElements = @"/ArchiveWizard/DataTypes/Type/Elements";
		internal const string Element = @"Element";
		internal const string ID = @"ID";
		internal const string Assembly = @"Assembly";
		internal const string Title = @"Title";
		internal const string WelcomePage = @"WelcomePage";
		internal const string SelectDataPage = @"SelectDataPage";
		internal const string JournalPage = @"JournalPage";
		internal const string MovingPage = @"MovingPage";
		internal const string Description = @"Description";
		internal const string Display = @"Display";
		internal const string HelpTopic = @"HelpTopic";
		internal const string CancelMoveWarning = @"CancelMoveWarning";

    }
}
