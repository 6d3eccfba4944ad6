/*
 * A dictionary that only stores the file number given at construction.
 */
namespace Sage.Data.CRE.Transactional
{
	public sealed partial class TsioDictionary : IVirtualDictionary
	{
		private int m_fileNum;
		public TsioDictionary(int fileNum)
		{
			this.m_fileNum = fileNum;
		}
	}
}
