/*
 * Visitor callbacks that run in Begin/End pairs for volumes, directories and data files, with each
 * Begin returning a bool; plain files get one VisitFile call.
 */
namespace Sage.Data.File {
	public interface IFileTreeVisitor {
		bool		VisitVolume_Begin		(FileContext context);
		void		VisitVolume_End			(FileContext context);

		bool		VisitDirectory_Begin	(FileContext context);
		void		VisitDirectory_End		(FileContext context);

		bool		VisitDataFile_Begin		(FileContext context);
		void		VisitDataFile_End		(FileContext context);

		void		VisitFile				(FileContext context);
	}
}
