namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// Settings of a bound grid column edited with a ComboBoxExt1 (kept in the column's Tag).
	/// </summary>
	public class ComboBoxExt1CustomProperties
	{
		private bool _allowNull;

		/// <summary>
		/// Whether the cell's value may be cleared.
		/// </summary>
		public bool AllowNull
		{
			get { return _allowNull; }
			set { _allowNull = value; }
		}
	}
}
