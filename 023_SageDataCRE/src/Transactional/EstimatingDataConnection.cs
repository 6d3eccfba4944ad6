using System.IO;
using Sage.Configuration;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// The data files of an estimate: the qualifier names the estimate's gateway file, or a folder
	/// whose data files all belong to it.
	/// </summary>
	internal class EstimatingDataConnection : FolderConnection
	{
		protected override string Root
		{
			get
			{
				string path = PathRegistrar.ResolveUrl(DatabaseQualifier);
				return File.Exists(path) ? Path.GetDirectoryName(path) : path;
			}
		}

		protected override void AddFiles(FileScanner scan, object[] tag)
		{
			string path = PathRegistrar.ResolveUrl(DatabaseQualifier);
			scan.AddSpecification(Root, File.Exists(path) ? Path.GetFileName(path) : "*.*", tag);
		}
	}
}
