using System.Collections;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// The record or header of an open file: its field buffer, filter, insert and update. A header
	/// (IVirtualHeader) uses the engine's header buffer of its number, a record that of its record
	/// type.
	/// </summary>
	public abstract class BaseRecord : IVirtualBaseRecord
	{
		protected int m_fileNum;
		protected int m_recNum;
		protected FilterManager m_filterManager = new FilterManager();

		protected BaseRecord(int fileNum, int recNum)
		{
			this.m_fileNum = fileNum;
			this.m_recNum = recNum;
		}

		/// <summary>
		/// The folder handle of the Xio calls; Tsio records have none.
		/// </summary>
		protected virtual unsafe void* DataFolder
		{
			get { return null; }
		}

		private char Kind
		{
			get { return this is IVirtualHeader ? 'H' : 'R'; }
		}

		/// <summary>
		/// A pushed-down record filter is applied by the engine on every fetch; otherwise the
		/// filter manager judges records here.
		/// </summary>
		public void SetFilter(ArrayList filters, bool pushDown)
		{
			pushDown = pushDown && Kind == 'R';
			m_filterManager.SetFilter(filters, pushDown);
			if (pushDown)
				Module.xio_set_filter((short)m_fileNum, (short)m_recNum, () => m_filterManager.EvaluateRecord(this));
		}

		public virtual void ClearFilter()
		{
			m_filterManager.SetFilter(null, false);
		}

		public object GetField(int fieldNum)
		{
			return Module.xio_get_field((short)m_fileNum, Kind, (short)m_recNum, fieldNum);
		}

		public void PutField(int fieldNum, object val)
		{
			Module.xio_put_field((short)m_fileNum, Kind, (short)m_recNum, fieldNum, val);
		}

		public int NumRecords
		{
			get { return Module.xio_count((short)m_fileNum, (short)m_recNum); }
		}

		public void Insert()
		{
			Module.CheckStatus(Module.xio_insert((short)m_fileNum, (short)m_recNum), 0, true, "Insert", "");
		}

		public void Update()
		{
			Module.CheckStatus(Module.xio_update((short)m_fileNum, (short)m_recNum), 0, true, "Update", "");
		}
	}
}
