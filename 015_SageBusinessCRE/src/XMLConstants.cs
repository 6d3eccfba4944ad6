/*
 * Keeps the node names used for XmlDocument access to move data as internal string constants in a
 * struct, so they are compile-time values shared within the assembly and the struct carries no
 * state.
 */
namespace Sage.Business.CRE
{
	/// <summary>
	/// Contains all of the constants for XMLDocument access
	/// </summary>
	internal struct XMLConstants
	{
		#region MoveData
		// XMLConstants
		internal const string MoveData						= "MoveData" ;
		/// <summary>
		/// Each value spells the same text as its constant's name, and XML names match
		/// case-sensitively, so editing a value changes which nodes are found while renaming a
		/// constant does not.
		/// </summary>
		internal const string ID							= "ID" ;
		internal const string Source						= "Source" ;
		internal const string Destination					= "Destination" ;
		internal const string ConnectionType				= "ConnectionType" ;
		internal const string UseCurrentConnection			= "UseCurrentConnection" ;
		internal const string DataFolderPath				= "DataFolderPath" ;
		internal const string InitialTable					= "InitialTable" ;
		internal const string Command						= "Command" ;
		internal const string Database						= "Database" ;
		internal const string Tables						= "Tables" ;
		internal const string Table							= "Table" ;
		/// <summary>
		/// DestCommand and SourceCommand are distinct names, so the destination and source sides
		/// each have their own command node.
		/// </summary>
		internal const string DestCommand					= "DestCommand" ;
		internal const string SourceCommand					= "SourceCommand" ;
		internal const string CommandGroup					= "CommandGroup" ;
		internal const string CommandName					= "CommandName" ;
		internal const string PrimaryKey					= "PrimaryKey" ;
		internal const string Column						= "Column" ;
		internal const string Name							= "Name" ;
		internal const string ValidateAgent					= "ValidateAgent" ;
		internal const string TransformAgent				= "TransformAgent" ;
		internal const string DescriptionAgent				= "DescriptionAgent" ;
		internal const string Codebase						= "Codebase" ;
		internal const string Assembly						= "Assembly" ;
		internal const string Type							= "Type" ;
		/// <summary>
		/// RelatedTables and RelatedTable differ only by the trailing s, so mixing them up matches
		/// a different node without any compile error.
		/// </summary>
		internal const string RelatedTables					= "RelatedTables" ;
		internal const string RelatedTable					= "RelatedTable" ;
		internal const string Parameter						= "Parameter" ;
		internal const string ParentColumn					= "ParentColumn" ;
		internal const string CleanupAgent					= "CleanupAgent" ;
		internal const string FinalCleanupAgent				= "FinalCleanupAgent" ;
		#endregion
	}
}
