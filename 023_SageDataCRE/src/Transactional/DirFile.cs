/*
 * Declares an internal class whose only member is an empty constructor.
 */
namespace Sage.Data.CRE.Transactional
{
	internal class DirFile
	{
		public DirFile()
		{
		}
	}
}
