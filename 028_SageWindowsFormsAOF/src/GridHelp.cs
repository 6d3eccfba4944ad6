using System;
using System.Collections;
using System.ComponentModel;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// The help of a grid's columns: one ColumnHelp per bound column, naming what F1 (or a help
	/// click) on that column shows. GridFacilitiesAgent finds it in the working set under its
	/// GridHelp name.
	/// </summary>
	[ToolboxItem(true)]
	public class GridHelp : Component
	{
		/// <summary>
		/// How a column's help is shown: a popup help window with an HTML help page, or a WinHelp
		/// popup of a context number.
		/// </summary>
		public enum HelpFileType
		{
			CustomHelpWindow,
			WinHelp
		}

		private ColumnHelpCollection _columnHelp;
		private string _helpFile = "";

		public GridHelp()
		{
			_columnHelp = new ColumnHelpCollection(this);
		}

		public GridHelp(IContainer container) : this()
		{
			container.Add(this);
		}

		[Category("Help"), Description("The help file of the columns that name none of their own")]
		public string HelpFile
		{
			get { return _helpFile; }
			set { _helpFile = value == null ? "" : value; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ColumnHelpCollection ColumnHelp
		{
			get { return _columnHelp; }
		}
	}

	/// <summary>
	/// The ColumnHelp objects of a GridHelp.
	/// </summary>
	public class ColumnHelpCollection : CollectionBase
	{
		private GridHelp _owner;

		internal ColumnHelpCollection(GridHelp owner)
		{
			_owner = owner;
		}

		public ColumnHelp this[int index]
		{
			get { return (ColumnHelp)List[index]; }
		}

		public int Add(ColumnHelp columnHelp)
		{
			return List.Add(columnHelp);
		}

		public void AddRange(ColumnHelp[] columnHelp)
		{
			foreach (ColumnHelp help in columnHelp)
			{
				Add(help);
			}
		}

		public void Remove(ColumnHelp columnHelp)
		{
			List.Remove(columnHelp);
		}

		protected override void OnInsertComplete(int index, object value)
		{
			((ColumnHelp)value).Owner = _owner;
		}
	}

	/// <summary>
	/// The help of one grid column (by its mapping name): a page of an HTML help file shown in a
	/// popup help window, or a WinHelp popup (MajorID the file's context map, MinorID the topic).
	/// </summary>
	[ToolboxItem(false)]
	public class ColumnHelp : Component
	{
		private string _columnName = "";
		private GridHelp.HelpFileType _helpType = GridHelp.HelpFileType.CustomHelpWindow;
		private string _helpFile = "";
		private string _helpPage = "";
		private int _majorID = 0;
		private int _minorID = 0;
		private GridHelp _owner;

		public ColumnHelp()
		{
		}

		public ColumnHelp(IContainer container) : this()
		{
			container.Add(this);
		}

		[Category("Help"), Description("The mapping name of the column")]
		public string ColumnName
		{
			get { return _columnName; }
			set { _columnName = value == null ? "" : value; }
		}

		[Category("Help")]
		public GridHelp.HelpFileType HelpType
		{
			get { return _helpType; }
			set { _helpType = value; }
		}

		[Category("Help"), Description("The help file; empty takes the help file of the GridHelp")]
		public string HelpFile
		{
			get { return (_helpFile.Length == 0 && _owner != null) ? _owner.HelpFile : _helpFile; }
			set { _helpFile = value == null ? "" : value; }
		}

		[Category("Help"), Description("The page of the help file shown for the column")]
		public string HelpPage
		{
			get { return _helpPage; }
			set { _helpPage = value == null ? "" : value; }
		}

		[Category("Help"), Description("WinHelp: the major id of the column's popup")]
		public int MajorID
		{
			get { return _majorID; }
			set { _majorID = value; }
		}

		[Category("Help"), Description("WinHelp: the context number of the column's popup")]
		public int MinorID
		{
			get { return _minorID; }
			set { _minorID = value; }
		}

		internal GridHelp Owner
		{
			get { return _owner; }
			set { _owner = value; }
		}
	}
}
