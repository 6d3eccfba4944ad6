/*
 * A dictionary tied to a data folder and a file number, with a standard lookup flag that the
 * two-argument constructor sets to false.
 */
using System.Runtime.InteropServices;

namespace Sage.Data.CRE.Transactional
{
	public sealed partial class XioDictionary : IVirtualDictionary
	{
		private IVirtualDataFolder m_df;
		private int m_fileNum;
		private bool m_standardLookup;
		/// <summary>
		/// Reads the folder's Handle as a raw pointer on each access.
		/// </summary>
		private unsafe void* DataFolder
		{
			get
			{
				return (void*)this.m_df.Handle;
			}
		}
		public XioDictionary(IVirtualDataFolder df, int fileNum, [MarshalAs(UnmanagedType.U1)] bool standardLookup)
		{
			this.m_df = df;
			this.m_fileNum = fileNum;
			this.m_standardLookup = standardLookup;
		}

		public XioDictionary(IVirtualDataFolder df, int fileNum)
		{
			this.m_df = df;
			this.m_fileNum = fileNum;
			this.m_standardLookup = false;
		}
	}
}
