using System;
using System.IO;
using System.Windows.Forms;

using Sage.Business.CRE;

namespace Sage.Windows.Forms.CRE
{
	/// <summary>
	/// Journal step used when the journal page is not shown; makes the default file path unique.
	/// </summary>
	public class JournalPageNonUIElement : NonUIElementsBase
	{
		public JournalPageNonUIElement(object workingSet) : base(workingSet)
		{
		}

		/// <summary>
		/// OnElementActivate	:	Performs element actions after activating element.
		/// </summary>
		public override bool OnElementActivate ()
		{
			IJournal		journal		=	(IJournal)WorkingSetReference().GetValue("IJournal");

			// A null path does not match here and goes on to FileInfo instead.
			if (journal.FilePath == string.Empty)
			{
                throw new ApplicationException("Client applications not displaying the journal page, must provide a default file path.");
			}

			FileInfo	file		=	new FileInfo(journal.FilePath);

			// Takes a free name instead of overwriting, since no page is shown to ask the user.
			if (file.Exists)
			{
				journal.FilePath = NewUniquePath(journal.FilePath);
			}
			return base.OnElementActivate ();
		}
		#region Private methods
		/// <summary>
		/// NewUniquePath : Appends a number to the file name to create a new unique path
		/// </summary>
		/// <param name="path">The original path</param>
		/// <returns></returns>
		private string NewUniquePath(string path)
		{
			string		directory	=	GetDirectory(path);
			string		fileName	=	Path.GetFileNameWithoutExtension(path);
			string		ext			=	Path.GetExtension(path);
			string		newPath		=	string.Empty;
			int			num			=	1;

			// Counting starts at 1 and stops at the first name not on disk, so "C:\Logs\Run.pdf"
			// becomes "C:\Logs\Run 1.pdf", or "Run 2.pdf" if that exists too.
			do
			{
				newPath	=	string.Format("{0}{1} {2}{3}", directory, fileName, num.ToString(), ext);
				num++;
			}
			while (File.Exists(newPath));

			return newPath;
		}
		/// <summary>
		/// GetDirectory : Gets the current path and makes sure there is a directory separator on the end.
		/// </summary>
		/// <param name="path">The path to process.</param>
		/// <returns></returns>
		private string GetDirectory(string path)
		{
			string		directory	=	Path.GetDirectoryName(path);

			// GetDirectoryName returns a root such as "C:\" with its separator but "C:\Logs"
			// without one, so a separator is added only when missing.
			if (!directory.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) && 
				!directory.EndsWith(System.IO.Path.AltDirectorySeparatorChar.ToString()))
			{
				directory				=	string.Format("{0}{1}", directory, Path.DirectorySeparatorChar);
			}

			return directory;
		}
		#endregion
	}
}
