namespace Sage.Data.CRE.Transactional
{
	public sealed partial class TransactionGroup
	{
		private int m_number;
		public int Number
		{
			get
			{
				return this.m_number;
			}
		}
		/// <summary>
		/// Zero means no group, so repeat calls do nothing; the number is cleared only after the
		/// status goes to CheckShortStatus.
		/// </summary>
		public void Close()
		{
			if (this.m_number != 0)
			{
				short status = Module.tsio_remove_transaction_group((short)this.m_number, false);
				Module.CheckShortStatus((int)status, 0, false, "", "");
				this.m_number = 0;
			}
		}
	}
}
