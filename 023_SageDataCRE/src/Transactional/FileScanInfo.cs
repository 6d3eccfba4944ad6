/*
 * Pairs one matched file path with the tag of the specification that found it.
 */
namespace Sage.Data.CRE.Transactional
{
	internal struct FileScanInfo
	{
		public string File;
		public object[] Tag;

		public FileScanInfo(string file, object[] tag)
		{
			File = file;
			Tag = tag;
		}
	}
}
