/*
 * Filter stores a name and an ArrayList of FilterRow conditions, with XmlSerializer attributes for
 * saving, and GetSelectionCriteria turns its valid rows into a criteria string. Filters holds a
 * list of Filter objects and static events raised through its Fire methods.
 */
using System;
using System.Collections;
using System.Xml.Serialization;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Filter is a named list of filter rows.  It is used by Filters.
	/// </summary>
	public class Filter
	{
		private string _name;
		private ArrayList _filterRows = new ArrayList();

		public Filter() {}

		/// <summary>
		/// Initializes a new instance of the Filter class from the
		/// values of another instance of Filter.
		/// </summary>
		/// <param name="filter">The filter to copy.</param>
		public Filter(Filter filter)
		{
			if (filter == null)
				throw new ArgumentException(StringTable.GetString("InvalidArgument"));

			_name = filter.Name;

			FilterRows = new ArrayList();
			foreach (FilterRow row in filter.FilterRows)
			{
					FilterRows.Add(new FilterRow(row));
			}
		}

		/// <summary>
		/// A named filter starts with ten empty rows, each invalid until its column, test and value
		/// are set.
		/// </summary>
		public Filter(string name)
		{
			_name = name;

			for (int i=0; i<10; i++)
			{
				_filterRows.Add(new FilterRow());
			}
		}

		[XmlAttribute]
		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}

		[XmlArrayItem(Type = typeof (FilterRow))]
		public ArrayList FilterRows
		{
			get { return _filterRows; }
			set { _filterRows = value; }
		}

		public string GetSelectionCriteria()
		{
			string criteria = "";
			bool first = true;
			foreach (FilterRow filter in FilterRows)
			{
				// Validate can blank a row and clears the first row's AndOr, so this call changes
				// the filter; single quotes are doubled, so O'Neil yields 'O''Neil'.
				if (filter.Validate(first))
					criteria += string.Format("{0} {1} {2} '{3}' ", filter.AndOr, filter.ColumnName, filter.Test, filter.Value.Replace("'", "''"));
				// first turns false after the first row even when that row was invalid, so every
				// later row needs AndOr.
				first = false;
			}
			return criteria;
		}

		public void CleanFilter()
		{
			bool first = true;
			foreach (FilterRow filter in FilterRows)
			{
				filter.Validate(first);
				first = false;
			}
		}
	}

	public class Filters
	{
		public const string NOFILTER = "<<No Filter>>";

		public delegate void FiltersChangedHandler();
		public delegate void FilterAppliedHandler(Filter filter);
		/// <summary>
		/// The events are static, so each subscriber hears every Filters instance.
		/// </summary>
		static public event FiltersChangedHandler FiltersChanged;
		static public event FilterAppliedHandler FilterApplied;

		static public void FireFiltersChanged()
		{
			if (FiltersChanged != null)
				FiltersChanged();
		}

		static public void FireFilterApplied(Filter filter)
		{
			if (FilterApplied != null)
				FilterApplied(filter);
		}

		[XmlArrayItem(Type = typeof (Filter))]
		public ArrayList FilterList
		{
			get { return _filters; }
			set { _filters = value; }
		}
		private ArrayList _filters = new ArrayList();
	}
}
