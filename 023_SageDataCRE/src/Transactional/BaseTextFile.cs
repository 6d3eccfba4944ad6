/*
 * Base for classes that map a text file onto a DataTable. The constructor resolves the path and
 * creates an empty table, which subclasses shape through SetTableSchema and SetPrimaryKey. Load
 * and Save open the file and pass the stream to the subclass's LoadFromStream and SaveToStream.
 */
using System.Data;
using System.IO;
using Sage.Configuration;

namespace Sage.Data.CRE.Transactional
{
	public abstract class BaseTextFile: ITextFile
	{
		private DataTable table;
		private string path;

		public BaseTextFile(string tableName, string textFilePath)
		{
			table = new DataTable(tableName);
			path = PathRegistrar.ResolveUrl(textFilePath);
		}
		protected void SetTableSchema(DataColumn[] columns)
		{
			table.Columns.AddRange(columns);
		}
		protected void SetPrimaryKey(DataColumn[] key)
		{
			table.PrimaryKey = key;
		}
		#region ITextFile Members

		public string Path
		{
			get {return path;}
		}

		public string TableName
		{
			get { return table.TableName; }
		}

		public DataTable Table
		{
			get { return table;}
		}
		public void Load()
		{
			// When the file is missing, the table keeps whatever rows it already had.
			if (!File.Exists(path)) 
				return;
			try {
				table.Clear();
				// BeginLoadData suspends constraints and index maintenance during parsing.
				// EndLoadData in the finally block restores them even if parsing throws, and that
				// is where duplicate keys are reported.
				table.BeginLoadData();
				using (StreamReader reader = new StreamReader(path)) {
					LoadFromStream(reader, table);
				}
			}
			finally {
				table.EndLoadData();
			}
		}
		public void Save()
		{
			// remove read-only attribute if necessary
			FileAttributes attrib = File.GetAttributes(path);
			if ((attrib & FileAttributes.ReadOnly) == FileAttributes.ReadOnly) {
				attrib &= ~FileAttributes.ReadOnly;
				File.SetAttributes(path, attrib);
			}
			using (StreamWriter writer = new StreamWriter(new FileStream(path, FileMode.Truncate, FileAccess.Write, FileShare.None))) {
				SaveToStream(writer, table);
			}
		}
		#endregion
		/// <summary>
		/// Returns the next non-empty token and leaves index just past it. For example, with
		/// ["A","","B"] at index 1, it returns "B" and sets index to 3.
		/// </summary>
		protected static string NextNonEmpty (string[] tokens, ref int index) 
		{
			// Skip empty tokens within the file
			while (index < tokens.Length && (tokens[index] == null || tokens[index] == string.Empty))
				index++;
			return tokens[index++];
		}

		protected abstract void LoadFromStream(TextReader reader, DataTable table);
		protected abstract void SaveToStream(TextWriter writer, DataTable table);
	}
}
