/*
 * A node with an ID, a name and an attribute table, which can be walked with a context and a
 * visitor.
 */
using System;

namespace Sage.Data.File {

	public interface IFileSystemNode {
		string ID			{ get; }
		FileSystemName Name			{ get; }
		System.Collections.Hashtable Attributes	{ get; }

		string Attribute	(string attr);
		bool FlagAttribute	(string attr);

		void Walk (FileContext context, IFileTreeVisitor visitor);
	}
}
