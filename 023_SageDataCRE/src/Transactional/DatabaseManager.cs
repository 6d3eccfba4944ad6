using System;
using System.Collections;
using System.Data;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// The tables of one connection: its own DataTables, then the tables of each cursor factory in
	/// the order added, all listed in ZZ_SCHEMA_TABLES (TABLE_NAME, TABLE_TYPE). Names match
	/// without regard to case.
	/// </summary>
	internal class DatabaseManager : IDataSchema
	{
		private const string SchemaTableName = "ZZ_SCHEMA_TABLES";
		private const string TableType = "DATA_TABLE";

		private string _name;
		private IDataConnection _con;
		private Hashtable _tables = new Hashtable(CaseInsensitiveHashCodeProvider.Default, CaseInsensitiveComparer.Default);
		private ArrayList _factories = new ArrayList();
		/// <summary>
		/// Open breakable cursors, broken by ClearAll so their users open them again on the new
		/// tables.
		/// </summary>
		private ArrayList _cursors = new ArrayList();

		public DatabaseManager(string name, IDataConnection con)
		{
			_name = name;
			_con = con;
		}

		public void AddTable(DataTable table)
		{
			_tables.Add(table.TableName, table);
		}

		public void AddFactory(ICursorFactory factory)
		{
			_factories.Add(factory);
		}

		public IDataCursor CursorFactory(string name, CursorMode mode, bool open_incompatible)
		{
			IDataCursor cursor = null;
			if (string.Compare(name, SchemaTableName, true) == 0)
			{
				cursor = new DataTableCursor(_con, SchemaTable());
			}
			else if (_tables.Contains(name))
			{
				cursor = new DataTableCursor(_con, (DataTable)_tables[name]);
			}
			for (int i = 0; cursor == null && i < _factories.Count; i++)
			{
				ICursorFactory factory = (ICursorFactory)_factories[i];
				foreach (TableSchemaInfo info in factory.GetTables())
				{
					if (string.Compare(info.TableName, name, true) == 0)
					{
						cursor = factory.CursorFactory(info.TableName, info.TableType, mode, open_incompatible);
						break;
					}
				}
			}
			if (cursor == null)
			{
				throw new ArgumentException(string.Format("The {0} connection has no table {1}.", _name, name), "name");
			}
			if (cursor is IBreakableCursor)
			{
				_cursors.Add(cursor);
				cursor.Closed += new EventHandler(CursorClosed);
			}
			return cursor;
		}

		private void CursorClosed(object sender, EventArgs e)
		{
			_cursors.Remove(sender);
		}

		private DataTable SchemaTable()
		{
			DataTable schema = new DataTable(SchemaTableName);
			DataColumn name = schema.Columns.Add("TABLE_NAME", typeof(string));
			schema.Columns.Add("TABLE_TYPE", typeof(string));
			schema.PrimaryKey = new DataColumn[] { name };
			schema.Rows.Add(new object[] { SchemaTableName, TableType });
			foreach (string table in _tables.Keys)
			{
				schema.Rows.Add(new object[] { table, TableType });
			}
			foreach (ICursorFactory factory in _factories)
			{
				foreach (TableSchemaInfo info in factory.GetTables())
				{
					// The first factory that names a table serves it, as in CursorFactory.
					if (schema.Rows.Find(info.TableName) == null)
					{
						schema.Rows.Add(new object[] { info.TableName, info.TableType });
					}
				}
			}
			return schema;
		}

		/// <summary>
		/// Breaks the open cursors and drops every table and factory.
		/// </summary>
		public void ClearAll()
		{
			foreach (IBreakableCursor cursor in _cursors.ToArray())
			{
				cursor.Break();
			}
			_cursors.Clear();
			foreach (ICursorFactory factory in _factories)
			{
				factory.Close();
			}
			_factories.Clear();
			_tables.Clear();
		}

		public void Close()
		{
			ClearAll();
		}

		#region IDataSchema Members

		public IDataConnection Connection
		{
			get { return _con; }
		}

		/// <summary>
		/// ZZ_SCHEMA_TABLES is built anew for each cursor, so there is nothing to refresh.
		/// </summary>
		public void Refresh()
		{
		}

		public IDataCursor Tables()
		{
			return CursorFactory(SchemaTableName, CursorMode.ReadOnly, true);
		}

		#endregion
	}
}
