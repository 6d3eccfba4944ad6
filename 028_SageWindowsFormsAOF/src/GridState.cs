using System;
using System.ComponentModel;
using System.Collections;
using System.Data.SqlClient;
using System.Xml.Serialization;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Serializable grid layout state: freeze count, sort settings, row header height and
	/// per-column state.
	/// </summary>
	public class GridState
	{
		#region Properties

		/// <summary>
		/// Get or set the FrozenCount property. 
		/// </summary>
		[XmlAttribute]
		public int FrozenCount
		{
			get {return _frozenCount;}
			set {_frozenCount = value;}
		}
		
		/// <summary>
		/// Get or set the SortColumn property. 
		/// </summary>
		[XmlAttribute]
		public int SortColumn
		{
			get {return _sortColumn;}
			set {_sortColumn = value;}
		}

		/// <summary>
		/// Get or set the RowHeaderHeight property. 
		/// </summary>
		[XmlAttribute]
		public int RowHeaderHeight
		{
			get {return _rowHeaderHeight;}
			set {_rowHeaderHeight = value;}
		}

		/// <summary>
		/// Get or set the SortDirection property. 
		/// </summary>
		[XmlAttribute]
		public ListSortDirection SortDirection
		{
			get {return _sortDirection;}
			set {_sortDirection = value;}
		}

		/// <summary>
		/// Get or set the Columns collection. 
		/// </summary>
		[XmlArrayItem(Type=typeof(ColState))]
		public ArrayList Columns
		{
			get {return _columns;}
			set {_columns = value;}
		}
		#endregion 

		#region Constructor
		
		public GridState()
		{
		}
		#endregion

		#region Member Variables

		int _frozenCount              = 0;
		int _sortColumn               = 0;
		int _rowHeaderHeight          = 0;
		ListSortDirection _sortDirection = ListSortDirection.Ascending;
		/// <summary>
		/// Starts empty rather than null, so a deserialized state without columns still gives an
		/// empty list.
		/// </summary>
		ArrayList              _columns = new ArrayList();

		#endregion
	}
}
