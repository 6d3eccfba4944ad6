using System.Data;
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("Sage.Data.CRE.Tests")]

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Why a data file was left out of the file scan.
	/// </summary>
	public enum CorruptionStatus
	{
		NoPVData,
		NoDataDictionary,
		NoGateway
	}

	/// <summary>
	/// Serves some tables of a connection; CursorFactory returns null for a table or type it does
	/// not serve.
	/// </summary>
	internal interface ICursorFactory
	{
		TableSchemaInfo[] GetTables();
		IDataCursor CursorFactory(string tableName, string tableType, CursorMode mode, bool open_incompatible);
		void Close();
	}

	/// <summary>
	/// A text file held as one table, loaded from and saved back to Path.
	/// </summary>
	public interface ITextFile
	{
		string Path { get; }
		string TableName { get; }
		DataTable Table { get; }
		void Load();
		void Save();
	}

	public interface IFileScannerFilter
	{
		bool UseThisFile(string fileName);
	}

	/// <summary>
	/// Walks the files of a file-scan table (FILE_ID, FULLNAME, TAG) and gives the dictionary of
	/// the current one.
	/// </summary>
	internal interface IFileManager
	{
		IDataCursor Files { get; }
		IDataRecordBuffer FileBuffer { get; }
		IVirtualDictionary Dictionary { get; }
		void Close();
	}

	/// <summary>
	/// A cursor that its connection can close under its user when the tables are rebuilt.
	/// </summary>
	internal interface IBreakableCursor
	{
		void Break();
	}
}
