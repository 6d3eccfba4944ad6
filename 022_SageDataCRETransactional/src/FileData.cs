namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// The headers and record types of an open file: Xio ones with a data folder, Tsio ones
	/// without.
	/// </summary>
	internal sealed class FileData : IVirtualData
	{
		private IVirtualDataFolder m_df;
		private int m_fileNum;
		private IVirtualDictionary m_dict;

		public FileData(IVirtualDataFolder df, int fileNum, IVirtualDictionary dict)
		{
			this.m_df = df;
			this.m_fileNum = fileNum;
			this.m_dict = dict;
		}

		public IVirtualHeader GetHeader(int num)
		{
			return m_df == null ? (IVirtualHeader)new TsioHeader(m_fileNum, num, m_dict) : new XioHeader(m_df, m_fileNum, num, m_dict);
		}

		public IVirtualRecord GetRecord(int num)
		{
			return m_df == null ? (IVirtualRecord)new TsioRecord(m_fileNum, num, m_dict) : new XioRecord(m_df, m_fileNum, num, m_dict);
		}
	}
}
