using System;
using System.Xml.Serialization;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// FilterRow defines one condition of a filter.
	/// </summary>
	public class FilterRow
	{
		public FilterRow() {}

		/// <summary>
		/// Initializes a new instance of the FilterRow class from the
		/// values of another instance of FilterRow.
		/// </summary>
		/// <param name="row">The FilterRow to copy.</param>
		public FilterRow(FilterRow row)
		{
			if (row == null)
				throw new ArgumentException(StringTable.GetString("InvalidArgument"));

			this._andOr = row.AndOr;
			this._columnName = row.ColumnName;
			this._test = row.Test;
			this._value = row.Value;
		}

		/// <summary>
		/// Validate existence
		/// </summary>
		/// <param name="first"></param>
		/// <returns>validity of row</returns>
		public bool Validate(bool first)
		{
			bool validity = true;

			// First cannot have AndOr
			if (first && _andOr.Length != 0)
				_andOr = "";
			// Not First must have AndOr
			else if (!first && _andOr.Length == 0)
				validity = false;

			// Otherwise require others be filled in
			validity = validity && ColumnName.Length > 0 && Test.Length > 0 && Value.Length > 0;

			if (!validity)
			{
				AndOr = "";
				Test = "";
				ColumnName = "";
				Value = "";
			}

			return validity;
		}

		private string _andOr = "";

		[XmlAttribute]
		public string AndOr
		{
			get { return _andOr; }
			set { _andOr = value; }
		}

		private string _columnName = "";

		[XmlAttribute]
		public string ColumnName
		{
			get { return _columnName; }
			set { _columnName = value; }
		}

		private string _test = "";

		[XmlAttribute]
		public string Test
		{
			get { return _test; }
			set { _test = value; }
		}

		private string _value = "";

		[XmlAttribute]
		public string Value
		{
			get { return _value; }
			set { _value = value; }
		}
	}
}
