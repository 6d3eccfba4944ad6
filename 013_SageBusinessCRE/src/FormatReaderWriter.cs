/*
 * Reads and saves the descriptions, lengths, sections and custom lists that formatting uses for
 * each field code, preferring accounting overrides and falling back to system defaults.
 * FormatReaderWriter answers every lookup from a ReadCache, whose DataTables load on first access
 * and are dropped after a save, a connection change, a data refresh or a broadcast
 * custom-descriptions message, so the next read reloads them. Field 9 is treated apart: its
 * combined sections take their filters, lengths and descriptions from the simple sections A, B, C,
 * base and suffix. SectionedComparer orders strings by cutting them into letter, digit and
 * separator runs and padding each run so that segments line up position by position.
 */
using System;
using System.Data;
using System.Diagnostics;

using tsConnection = Sage.Data.CRE.CurrentConnectionInfo;

using Sage.Data.CRE;
using Sage.Messaging;
using Sage.Diagnostics;
using Sage.Data.AOF;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Summary description for FormatReaderWriter.
	/// </summary>
	internal sealed class FormatReaderWriter
	{
		/// <summary>
		/// The connection manager must be stored before Initialize runs, because Initialize hands
		/// it to ReadCache and SectionImpl and subscribes to its refresh event.
		/// </summary>
		internal FormatReaderWriter(ConnectionManager connectionManager, bool isCurrentConnection)
		{
			_connectionManager = connectionManager;
			Initialize(isCurrentConnection);
		}

		/// <summary>
		/// Section numbers for field code 9: 0 to 5 are stored sections, and 6 to 11 are
		/// combinations that LengthGL9, DescriptionGL9 and GL9SectionFilter build from the stored
		/// ones.
		/// </summary>
		private class GL
		{
			internal const int	GL_Field	= 9;
			internal const int	GL9_ENTIRE			=  0;
			internal const int	GL9_PREFIX_A		=  1;
			internal const int	GL9_PREFIX_B		=  2;
			internal const int	GL9_PREFIX_C		=  3;
			internal const int	GL9_BASE			=  4;
			internal const int	GL9_SUFFIX			=  5;
			internal const int	GL9_FULL_PREFIX		=  6;
			internal const int	GL9_BASE_SUFFIX		=  7;
			internal const int	GL9_ENTIRE_BASE		=  8;
			internal const int	GL9_PREFIX_AB		=  9;
			internal const int	GL9_PREFIX_ABC		= 10;
			internal const int	GL9_PREFIX_BC		= 11;
			internal const int	GL_FIRST			=  1;
			internal const int	GL_LAST				= 11;
		}

		/// <summary>
		/// Sends the edited rows through the accounting accessor under the "CRE_Format_DbCommands"
		/// command set with the given stored procedure name, and traces how long the call took.
		/// </summary>
		private void UpdateFromDataTable(String spName, DataTable table)
		{
			PerfTimer timer = new PerfTimer(PerfTimer.OutputType.Trace);
			timer.Start();
			_connectionManager.AccountingAccessor.UpdateFromDataTable("CRE_Format_DbCommands", spName, table);
			timer.Total("Accessors UpdateFromDataTable is {0}");
		}

		private SectionImpl _section;
		private ReadCache _readCache;
		ConnectionManager _connectionManager;

		internal SectionImpl Section
		{
			get { return _section; }
		}

		/// <summary>
		/// Returns a new table rather than a cached one. Accounting rows for the field are copied
		/// as they are. If there are none, system rows are used: the first row flagged Default is
		/// copied once with Id 0 and Default true, then every system row is copied with Default
		/// false. For example, system rows (1,"A",default) and (2,"B") give (0,"A",true),
		/// (1,"A",false) and (2,"B",false). Returns null when neither source has rows.
		/// </summary>
		internal DataTable CustomListTable(Int32 field)
		{
			DataTable result = null;
			// check Accounting database values first
			DataRow[] rows = _readCache.AccountingCustomListsDataTable.Select
				(String.Format("{0}={1}", Fields.FieldCode, field));

			// Importing into a fresh table keeps callers' edits out of the cached accounting
			// table.
			if (rows.Length > 0)
				result = ImportUserDefinedTable(Tables.CustomListsTable, rows[0].Table.Columns, rows);
			else // no custom lists defined for field in Accounting, check system
			{
				rows = _readCache.SystemCustomListsDataTable.Select
					(String.Format("{0}={1}", Fields.FieldCode, field));

				if (rows.Length > 0)
				{
					result = BuildUserDefinedTable(Tables.CustomListsTable,
						_readCache.AccountingCustomListsDataTable.Columns);
					foreach (DataRow row in rows)
					{
						if ((bool)row[Fields.Default])
						{
							DataRow defaultRow = result.NewRow();

							defaultRow[Fields.FieldCode]   = row[Fields.FieldCode];
							defaultRow[Fields.Id]          = 0;
							defaultRow[Fields.Description] = row[Fields.Description];
							defaultRow[Fields.Default]     = true;
							result.Rows.Add(defaultRow);
							break;
						}
					}
					foreach (DataRow row in rows)
					{
						DataRow newRow = result.NewRow();
						newRow[Fields.FieldCode]   = row[Fields.FieldCode];
						newRow[Fields.Id]          = row[Fields.Id];
						newRow[Fields.Description] = row[Fields.Description];
						newRow[Fields.Default]     = false;
						result.Rows.Add(newRow);
					}
				}
			}

			return result;
		}

		/// <summary>
		/// Hands out the cached table itself, so changes made to it are seen by later lookups until
		/// the cache is reset.
		/// </summary>
		internal DataTable CustomListTable()
		{
			return _readCache.AccountingCustomListsDataTable;
		}

		/// <summary>
		/// A fieldCode of 0 returns the whole cached accounting sections table. Otherwise rows are
		/// filtered by field and, when section is non-zero, by section; for field 9 the section
		/// becomes an OR of stored sections. For example, field 9 with section 7 gives "FieldCode =
		/// 9 AND (Section = 4 OR Section = 5)". Field 9 with section 0 or 8 adds no section term.
		/// </summary>
		internal DataTable SectionsTable(Int32 fieldCode, Int32 section)
		{
			DataTable result;
			if (fieldCode != 0)
			{
				String baseFilter = String.Format("FieldCode = {0}", fieldCode);
				String filter     = baseFilter;
				if (section != 0)
				{
					if (fieldCode == GL.GL_Field)
					{
						String gl9SectionFilter = GL9SectionFilter(section);
						if (gl9SectionFilter.Length > 0)
							filter = String.Format("{0} AND ({1})", filter, gl9SectionFilter);
					}
					else
						filter = String.Format("{0} AND {1} = {2}", filter, Fields.Section, section);
				}

				DataRow[] rows = _readCache.AccountingSectionsDataTable.Select(filter);
				// With no accounting rows, the same filter is run on the system key fields. Each
				// match is copied with Section set to 0 into a table that has the accounting
				// columns. If nothing matches there either, the result is an empty table.
				if (rows.Length == 0)
				{
					rows   = _readCache.SystemKeyFieldsDataTable.Select(filter);
					result = BuildUserDefinedTable("Sections",
						_readCache.AccountingSectionsDataTable.Columns);
					if (rows.Length > 0)
					{
						foreach (DataRow row in rows)
						{
							DataRow newRow = result.NewRow();
							newRow["FieldCode"   ] = row["FieldCode"];
							newRow["Section"     ] = 0;
							newRow["Description" ] = row["Description"];
							newRow["Length"      ] = row["Length"];
							result.Rows.Add(newRow);
						}
					}
				}
				else
					result = ImportUserDefinedTable("Sections",
						_readCache.AccountingSectionsDataTable.Columns, rows);
			}
			else
				result = _readCache.AccountingSectionsDataTable;
			return result;
		}

		/// <summary>
		/// When the message is posted, the cache reset is left to ReadCache's handler for that
		/// message; only when no broadcast channel exists is the cached table dropped here.
		/// </summary>
		internal void SaveCustomLists(DataTable table)
		{
			UpdateFromDataTable("spCustomLists", table);
			if (!SendCustomDescriptionsChangedMessage())
				_readCache.ResetAccountingCustomListsDataTable();
		}

		/// <summary>
		/// The update runs while the database-side flush delay is on, and FlushCache runs once
		/// after the whole update and before the delay is lifted.
		/// </summary>
		internal void SaveSections(DataTable table)
		{
			PerfTimer timer = new PerfTimer(PerfTimer.OutputType.Trace);
			DelayCacheFlush(true);
			timer.Start();
			UpdateFromDataTable("spSections", table);
			timer.Total("UpdateFromDataTable sections {0}");
			FlushCache();
			DelayCacheFlush(false);

			if (!SendCustomDescriptionsChangedMessage())
				_readCache.ResetAccountingSectionsDataTable();
		}

		/// <summary>
		/// The base text comes from the system key field row, which must match exactly once or
		/// ArgumentException is thrown. A non-empty accounting description for the same field and
		/// section replaces it.
		/// </summary>
		internal String Description(Int32 field, Int32 section)
		{
			if (field == GL.GL_Field)
				return DescriptionGL9(section);

			// grab standard field description
			DataRow row = LookupField(field);
			if (row == null)
				throw new ArgumentException
					(
					String.Format("Unable to find description for field code {0}.", field),
					"field"
					);
			String desc = (string)row[Fields.Description];

			// grab custom override desriptions and return
			DataRow customRow = LookupFieldSection(field, section);
			if (customRow != null)
			{
				String customDesc = (string)customRow[Fields.Description];
				if (customDesc != null && customDesc != String.Empty)
					desc = customDesc;
			}
			return desc;
		}

		internal Int32 Length(Int32 field, Int32 section)
		{
			return Length(field, section, false);
		}

		/// <summary>
		/// An accounting section row wins. Without one, customOnly returns 0; otherwise the system
		/// key field length is used, and ArgumentException is thrown if that row is missing. For
		/// example, Length(5, 2, true) with no section row returns 0.
		/// </summary>
		internal Int32 Length(Int32 field, Int32 section, bool customOnly)
		{
			if (field == GL.GL_Field)
				return LengthGL9(section);
			else
			{
				Int32 result = 0;
				DataRow row = LookupFieldSection(field, section);
				if (row != null)
				{
					result = (UInt16) row[Fields.Length];
				}
				else if (!customOnly)
				{
					row = LookupField(field);
					if (row != null)
						result = (Int32)row[Fields.Length];
					else
						throw new ArgumentException
							(
							String.Format("Unable to find length for field code {0}.", field),
							"field"
							);
				}
				return result;
			}
		}

		/// <summary>
		/// This method is called when an entry is modified in the database
		/// connection area of the application UI.  We check to see if the connection
		/// is valid, and that the information that updated it was different than what
		/// we already have in memory.  If it is a new connection, we inform the
		/// accessor that its connection string is bad.
		/// </summary>
		private void CurrentConnectionInfo_CurrentConnectionInfoChanged
			(
			object sender,
			CurrentConnectionInfoChangedEventArgs args
			)
		{
			// Nothing happens unless the connection string actually differs. Then only the tables
			// read over that connection are dropped: accounting tables for Data, system tables for
			// Companies. Other connection types only reset the accessor.
			if (_connectionManager.ConnectionChanged(args.ConnectionInfoType,
				args.ConnectionInfo.ConnectionString))
			{
				_connectionManager.ResetAccessor(args.ConnectionInfoType);

				if (args.ConnectionInfoType == ConnectionInfoType.Data)
				{
					_readCache.ResetAccountingCustomListsDataTable();
					_readCache.ResetAccountingSectionsDataTable();
				}
				else if (args.ConnectionInfoType == ConnectionInfoType.Companies)
				{
					_readCache.ResetSystemCustomListsDataTable();
					_readCache.ResetSystemKeyFieldsDataTable();
					_readCache.ResetSystemSectionsDataTable();
				}
			}
		}

		/// <summary>
		/// A full data refresh drops all five cached tables so every later read reloads them.
		/// </summary>
		private void _connectionManager_AccountingDataRefreshed(object sender, EventArgs args)
		{
			_readCache.ResetAll();
		}

		private void Initialize(bool isCurrentConnection)
		{
			// Cache and section helper are created before any event subscription, so a handler
			// never runs against a null _readCache.
			_readCache = new ReadCache(_connectionManager);
			_section = new SectionImpl(_connectionManager);
			_connectionManager.AccountingDataRefreshed += new DataRefreshedHandler(_connectionManager_AccountingDataRefreshed);
			// Only the current-connection instance follows changes to the shared connection info.
			if (isCurrentConnection)
				tsConnection.CurrentConnectionInfoChanged
					+= new CurrentConnectionInfoChangedHandler(CurrentConnectionInfo_CurrentConnectionInfoChanged);
		}

		/// <summary>
		/// The columns are cloned because a DataColumn can belong to only one DataTable, so the
		/// source table's columns cannot be added directly.
		/// </summary>
		private DataTable BuildUserDefinedTable(String tableName, DataColumnCollection srcColumns)
		{
			DataTable table = new DataTable(tableName);
			foreach (DataColumn srcCol in srcColumns)
				table.Columns.Add(CloneColumn(srcCol));

			return table;
		}

		private DataTable ImportUserDefinedTable(String tableName, DataColumnCollection srcColumns, DataRow[] srcRows)
		{
			DataTable dt = BuildUserDefinedTable(tableName, srcColumns);
			ImportRows(dt, srcRows);
			return dt;
		}

		private void ImportRows(DataTable dt, DataRow[] rows)
		{
			// ImportRow copies values and row state; each source row has the columns the target
			// was built from.
			if (rows.Length > 0)
				foreach (DataRow row in rows)
					dt.ImportRow(row);
		}

		private DataColumn CloneColumn(DataColumn src)
		{
			// Copies the schema settings one by one so the new column behaves like the source,
			// including defaults, expressions, read-only and uniqueness.
			DataColumn dest = new DataColumn(src.ColumnName, src.DataType);
			dest.AllowDBNull			= src.AllowDBNull;
			dest.AutoIncrement			= src.AutoIncrement;
			dest.AutoIncrementSeed		= src.AutoIncrementSeed;
			dest.AutoIncrementStep		= src.AutoIncrementStep;
			dest.Caption				= src.Caption;
			dest.ColumnMapping			= src.ColumnMapping;
			dest.DefaultValue			= src.DefaultValue;
			dest.Expression				= src.Expression;
			dest.MaxLength				= src.MaxLength;
			dest.Namespace				= src.Namespace;
			dest.Prefix					= src.Prefix;
			dest.ReadOnly				= src.ReadOnly;
			dest.Unique					= src.Unique;
			return dest;
		}

		/// <summary>
		/// in the old formatter, we always used the default connection
		/// </summary>
		private DataRow LookupField(Int32 field)
		{
			// Returns null when no row matches and also when more than one does; callers treat
			// both as missing.
			String filter = String.Format("{0} = {1}", Fields.FieldCode, field);
			DataRow[] rows = _readCache.SystemKeyFieldsDataTable.Select(filter);
			if (rows.Length != 1)
				return null;
			return rows[0];
		}

		/// <summary>
		/// in the old formatter, we always used the default connection
		/// </summary>
		private DataRow LookupFieldSection(Int32 field, Int32 section)
		{
			// Like LookupField, this gives null for zero or several matches, which Description,
			// Length and SectionLength read as no accounting override.
			String filter = String.Format
				(
				"{0} = {1} AND {2} = {3}",
				Fields.FieldCode, field, Fields.Section, section
				);
			DataRow[] rows = _readCache.AccountingSectionsDataTable.Select(filter);
			if (rows.Length != 1)
				return null;
			return rows[0];
		}

		private void DelayCacheFlush(Boolean doDelay)
		{
			// we don't care about disconnecting, because we're temporarily
			// set a session property, and we don't want the table info to
			// go away
			StoredProcBase unused = new StoredProcBase(_connectionManager);
			// The scalar result of the DelayCacheFlush stored procedure is discarded; only the
			// Delay parameter matters.
			unused.ExecuteScalar(StoredProcBase.StoredProcs.DelayCacheFlush,
				new String[] { StoredProcBase.ParamNames.Delay }, new Object[] { doDelay });
		}

		private void FlushCache()
		{
			// we don't care about disconnecting
			StoredProcBase unused = new StoredProcBase(_connectionManager);
			unused.ExecuteScalar(StoredProcBase.StoredProcs.FlushCache);
		}

		/// <summary>
		/// java parser/formatter uses this, new one in desktop does not
		/// </summary>
		private bool SendCustomDescriptionsChangedMessage()
		{
			// True whenever a broadcast channel exists and the message was posted. False tells the
			// callers that no listener will reset the cache, so they reset it themselves.
			bool sent = false;
			IMessageBoard board = DesktopChannelProvider.GetBroadcastChannel();
			if (board != null)
			{
				board.PostMessage(new MessageTypeDescriptor(Messages.CustomDescriptionsChanged).Xml, null, null);
				sent = true;
			}
			return sent;
		}

		private String DescriptionGL9(Int32 section)
		{
			// Combined sections read the custom description of one stored section: 8 uses 0, 9
			// uses 2, and 10 and 11 use 3; all others use their own number.
			Int32 section2 = section;
			switch (section)
			{
				case GL.GL9_ENTIRE_BASE:
					section2 = 0;
					break;
				case GL.GL9_PREFIX_AB:
					section2 = 2;
					break;
				case GL.GL9_PREFIX_ABC:
				case GL.GL9_PREFIX_BC:
					section2 = 3;
					break;
			}

			String desc		= null;
			DataRow customRow = LookupFieldSection(GL.GL_Field, section2);
			if (customRow != null)
				desc = (string)customRow[Fields.Description];

			// With no custom text, the base description of field 9 is used, with a label for the
			// requested section appended. For example, section 9 gives the base text plus " Prefix
			// AB"; sections 0 and 8 keep the base text unchanged.
			if (desc == null || desc == String.Empty)
			{
				// grab standard field description
				DataRow row = LookupField(GL.GL_Field);
				if (row != null)
				{
					desc = (String)row[Fields.Description];
					switch (section)
					{
							// skip the switch block ...
						case GL.GL9_ENTIRE:		break; 
						case GL.GL9_ENTIRE_BASE:   break; 
						case GL.GL9_PREFIX_A:  desc = desc + " Prefix A"; break;
						case GL.GL9_PREFIX_B:  desc = desc + " Prefix B"; break;
						case GL.GL9_PREFIX_C:  desc = desc + " Prefix C"; break;
						case GL.GL9_BASE:      desc = desc + " Base"; break;
						case GL.GL9_SUFFIX:    desc = desc + " Suffix"; break;
						case GL.GL9_FULL_PREFIX: desc = desc + " Full Prefix"; break;
						case GL.GL9_BASE_SUFFIX: desc = desc + " Base + Suffix"; break;
						case GL.GL9_PREFIX_AB: desc = desc + " Prefix AB"; break;
						case GL.GL9_PREFIX_ABC: desc = desc + " Prefix ABC"; break;
						case GL.GL9_PREFIX_BC: desc = desc + " Prefix BC"; break;
						// Any other section number is appended as digits, so section 12 gives the
						// base text plus " 12".
						default: // should never get here ...
							desc = desc + " " + section.ToString();
							break;
					} // endswitch
				}
				else
					throw new ArgumentException
						(
						String.Format("Unable to find description for field code {0}.", GL.GL_Field),
						"field"
						);
			}

			return desc;
		}

		/// <summary>
		/// Joined sections add one character for each separator between parts. With A=2, B=3 and
		/// C=4: AB=6, ABC=11 and BC=8, and any missing part (length 0) makes these 0. Full prefix
		/// stops at the first missing part: A=2 and B=0 give 2; A=2, B=3 and C=0 give 6. Base plus
		/// suffix with base 5 and suffix 0 gives 5. Section 8 reads the stored section 0 length.
		/// </summary>
		private Int32 LengthGL9(Int32 section)
		{
			switch (section)
			{
				case GL.GL9_PREFIX_AB: // AB Prefix = A + B
					Int32 prefixA = SectionLength(GL.GL_Field, GL.GL9_PREFIX_A);
					if (prefixA <= 0)
						return 0;
					Int32 prefixB = SectionLength(GL.GL_Field, GL.GL9_PREFIX_B);
					if (prefixB <= 0)
						return 0;
					return prefixA + prefixB + 1;

				case GL.GL9_PREFIX_ABC: // ABC Prefix = A + B + C
					prefixA = SectionLength(GL.GL_Field, GL.GL9_PREFIX_A);
					if (prefixA <= 0)
						return 0;
					prefixB = SectionLength(GL.GL_Field, GL.GL9_PREFIX_B);
					if (prefixB <= 0)
						return 0;
					Int32 prefixC = SectionLength(GL.GL_Field, GL.GL9_PREFIX_C);
					if (prefixC <= 0)
						return 0;
					return prefixA + prefixB + prefixC + 2;

				case GL.GL9_PREFIX_BC: // BC Prefix = B + C
					prefixB = SectionLength(GL.GL_Field, GL.GL9_PREFIX_B);
					if (prefixB <= 0)
						return 0;
					prefixC = SectionLength(GL.GL_Field, GL.GL9_PREFIX_C);
					if (prefixC <= 0)
						return 0;
					return prefixB + prefixC + 1;

				case GL.GL9_FULL_PREFIX: // Full Prefix
					prefixA = SectionLength(GL.GL_Field, GL.GL9_PREFIX_A);
					if (prefixA <= 0)
						return 0;
					prefixB = SectionLength(GL.GL_Field, GL.GL9_PREFIX_B);
					if (prefixB <= 0)
						return prefixA;
					prefixC = SectionLength(GL.GL_Field, GL.GL9_PREFIX_C);
					if (prefixC <= 0)
						return prefixA + prefixB + 1;
					return prefixA + prefixB + prefixC + 2;

				case GL.GL9_BASE_SUFFIX: // Base + Suffix
					Int32 baseEntry = SectionLength(GL.GL_Field, GL.GL9_BASE);
					if (baseEntry <= 0)
						return 0;
					Int32 suffix = SectionLength(GL.GL_Field, GL.GL9_SUFFIX);
					if (suffix <= 0)
						return baseEntry;
					return baseEntry + suffix + 1;

				case GL.GL9_ENTIRE_BASE: // Entire field
					return SectionLength(GL.GL_Field, GL.GL9_ENTIRE);

				case GL.GL9_PREFIX_A:
				case GL.GL9_PREFIX_B:
				case GL.GL9_PREFIX_C:
				case GL.GL9_BASE:
				case GL.GL9_SUFFIX:
					return SectionLength(GL.GL_Field, section);
			}

			// Sections outside the listed cases, including 0, read their own stored length, or 0
			// if there is none.
			return SectionLength(GL.GL_Field, section);
		}

		private String GL9SectionFilter(Int32 section)
		{
			// Returns a DataTable Select expression over the Section column. It is empty for
			// sections 0 and 8 and for unknown numbers. Combined sections recurse into the simple
			// cases joined by OR, so 6 and 10 yield the same filter.
			String result = "";
			switch (section)
			{
				case GL.GL9_PREFIX_A:  result = String.Format("{0} = {1}", Fields.Section, 1); break;
				case GL.GL9_PREFIX_B:  result = String.Format("{0} = {1}", Fields.Section, 2); break;
				case GL.GL9_PREFIX_C:  result = String.Format("{0} = {1}", Fields.Section, 3); break;
				case GL.GL9_BASE:      result = String.Format("{0} = {1}", Fields.Section, 4); break;
				case GL.GL9_SUFFIX:    result = String.Format("{0} = {1}", Fields.Section, 5); break;
				case GL.GL9_FULL_PREFIX: // Full Prefix
					result = String.Format("{0} OR {1} OR {2}",
						GL9SectionFilter(GL.GL9_PREFIX_A),
						GL9SectionFilter(GL.GL9_PREFIX_B),
						GL9SectionFilter(GL.GL9_PREFIX_C));
					break;
				case GL.GL9_BASE_SUFFIX: // Base + Suffix
					result =String.Format("{0} OR {1}",
						GL9SectionFilter(GL.GL9_BASE),
						GL9SectionFilter(GL.GL9_SUFFIX));
					break;
				case GL.GL9_PREFIX_AB: // AB Prefix = A + B
					result = String.Format("{0} OR {1}",
						GL9SectionFilter(GL.GL9_PREFIX_A),
						GL9SectionFilter(GL.GL9_PREFIX_B));
					break;
				case GL.GL9_PREFIX_ABC: // ABC Prefix = A + B + C
					result = String.Format("{0} OR {1} OR {2}",
						GL9SectionFilter(GL.GL9_PREFIX_A),
						GL9SectionFilter(GL.GL9_PREFIX_B),
						GL9SectionFilter(GL.GL9_PREFIX_C));
					break;
				case GL.GL9_PREFIX_BC: // BC Prefix = B + C
					result = String.Format("{0} OR {1}",
						GL9SectionFilter(GL.GL9_PREFIX_B),
						GL9SectionFilter(GL.GL9_PREFIX_C));
					break;
			}
			return result;
		}

		private Int32 SectionLength(Int32 field, Int32 section)
		{
			// Missing or ambiguous rows give 0, which LengthGL9 treats as an absent part;
			// Convert.ToInt32 accepts whatever numeric type the column holds.
			Int32 result = 0;
			DataRow row  = LookupFieldSection(field, section);
			if (row != null)
				result = Convert.ToInt32(row[Fields.Length]);
			return result;
		}
 	}

	#region ReadCache class ---------------------------------------------------------
	/// <summary>
	/// Encapsulates a collection of DataTables used as a cache for read operations
	/// </summary>
	internal sealed class ReadCache : IDisposable
	{
		/// <summary>
		/// A table's presence in this DataSet, by name, is what marks it as loaded; removing it
		/// makes the next property access reload it.
		/// </summary>
		private DataSet _customKeyFieldsDataSet;
		/// <summary>
		/// Set only when a broadcast channel existed at construction.
		/// </summary>
		private MessageTargetDispatcher _desktopDispatcher;
		private ConnectionManager _connectionManager;

		internal ReadCache(ConnectionManager connectionManager)
		{
			_connectionManager = connectionManager;
			_customKeyFieldsDataSet = new DataSet("Custom Key Fields");
			RegisterCustomDescriptionsChangedHandler();
		}

		~ReadCache()
		{
			// The finalizer and Dispose both unregister the dispatcher, so the message handler
			// stops calling into this cache.
			DoDispose();
		}

		public void Dispose() // IDisposable
		{
			DoDispose();
			GC.SuppressFinalize(this);
		}

		#region DataTable properties
		internal DataTable SystemKeyFieldsDataTable
		{
			get
			{
				// The table loads on first access by running the stored procedure through the
				// system accessor, and stays until a Reset method removes it.
				if (!_customKeyFieldsDataSet.Tables.Contains(Tables.SystemKeyFieldsTable))
					_customKeyFieldsDataSet.Tables.Add(
						GetTable(_connectionManager.SystemAccessor, StoredProc.SystemKeyFieldsSp,
						Tables.SystemKeyFieldsTable));
				return _customKeyFieldsDataSet.Tables[Tables.SystemKeyFieldsTable];
			}
		}

		/// <summary>
		/// Drops every cached table, both accounting and system.
		/// </summary>
		internal void ResetAll()
		{
			ResetAccountingCustomListsDataTable();
			ResetAccountingSectionsDataTable();
			ResetSystemCustomListsDataTable();
			ResetSystemKeyFieldsDataTable();
			ResetSystemSectionsDataTable();
		}

		internal void ResetSystemKeyFieldsDataTable()
		{
			if (_customKeyFieldsDataSet.Tables.Contains(Tables.SystemKeyFieldsTable))
				_customKeyFieldsDataSet.Tables.Remove(Tables.SystemKeyFieldsTable);
		}

		internal DataTable SystemCustomListsDataTable
		{
			get
			{
				if (!_customKeyFieldsDataSet.Tables.Contains(Tables.SystemCustomListsTable))
					_customKeyFieldsDataSet.Tables.Add(
						GetTable(_connectionManager.SystemAccessor, StoredProc.SystemCustomListsSp,
						Tables.SystemCustomListsTable));
				return _customKeyFieldsDataSet.Tables[Tables.SystemCustomListsTable];
			}
		}

		internal void ResetSystemCustomListsDataTable()
		{
			if (_customKeyFieldsDataSet.Tables.Contains(Tables.SystemCustomListsTable))
				_customKeyFieldsDataSet.Tables.Remove(Tables.SystemCustomListsTable);
		}

		internal DataTable SystemSectionsDataTable
		{
			get
			{
				if (!_customKeyFieldsDataSet.Tables.Contains(Tables.SystemSectionsTable))
					_customKeyFieldsDataSet.Tables.Add(
						GetTable(_connectionManager.SystemAccessor, StoredProc.SystemSectionsSp,
						Tables.SystemSectionsTable));
				return _customKeyFieldsDataSet.Tables[Tables.SystemSectionsTable];
			}
		}

		internal void ResetSystemSectionsDataTable()
		{
			if (_customKeyFieldsDataSet.Tables.Contains(Tables.SystemSectionsTable))
				_customKeyFieldsDataSet.Tables.Remove(Tables.SystemSectionsTable);
		}

		internal DataTable AccountingCustomListsDataTable
		{
			get
			{
				if (!_customKeyFieldsDataSet.Tables.Contains(Tables.AccountingCustomListsTable))
					_customKeyFieldsDataSet.Tables.Add(
						GetTable(_connectionManager.AccountingAccessor, StoredProc.AccountingCustomListsSp,
						Tables.AccountingCustomListsTable));
				return _customKeyFieldsDataSet.Tables[Tables.AccountingCustomListsTable];
			}
		}

		internal void ResetAccountingCustomListsDataTable()
		{
			if (_customKeyFieldsDataSet.Tables.Contains(Tables.AccountingCustomListsTable))
				_customKeyFieldsDataSet.Tables.Remove(Tables.AccountingCustomListsTable);
		}

		internal DataTable AccountingSectionsDataTable
		{
			get
			{
				if (!_customKeyFieldsDataSet.Tables.Contains(Tables.AccountingSectionsTable))
					_customKeyFieldsDataSet.Tables.Add(
						GetTable(_connectionManager.AccountingAccessor, StoredProc.AccountingSectionsSp,
						Tables.AccountingSectionsTable));
				return _customKeyFieldsDataSet.Tables[Tables.AccountingSectionsTable];
			}
		}

		internal void ResetAccountingSectionsDataTable()
		{
			if (_customKeyFieldsDataSet.Tables.Contains(Tables.AccountingSectionsTable))
				_customKeyFieldsDataSet.Tables.Remove(Tables.AccountingSectionsTable);
		}
		#endregion

		/// <summary>
		/// Registered by its name as a string, so the method name and that string must stay the
		/// same. Any custom-descriptions broadcast empties the whole cache.
		/// </summary>
		private void CustomDescriptionsChangedHandler(string mtd, object o)
		{            
			System.Diagnostics.Trace.WriteLine("***Resetting Read Cache in formatter.");
			ResetAll();
		}

		private void RegisterCustomDescriptionsChangedHandler()
		{
			// Without a broadcast channel no handler is registered, and the cache is then
			// refreshed only by explicit reset calls.
			IMessageBoard board = DesktopChannelProvider.GetBroadcastChannel();
			if (board != null)
			{
				_desktopDispatcher = new MessageTargetDispatcher(board);
				_desktopDispatcher.RegisterMessageTargetDelegate(Messages.CustomDescriptionsChanged,this,"CustomDescriptionsChangedHandler");
			}
		}

		private DataTable GetTable(DataAccessor acc, String sp, String tableName)
		{
			// Returns null when the accessor is null. The connection is released in the finally
			// block even if the command throws.
			DataTable table = null;
			if (acc != null)
			{
				System.Data.IDbConnection connection = acc.Provider.GetConnection();
				tsDbCommand scanCommand = (tsDbCommand)connection.CreateCommand();
				scanCommand.CommandType = CommandType.StoredProcedure;
				scanCommand.CommandText = sp;
				try
				{
					int recordsAffected;
					DataSet dataSet = (DataSet)scanCommand.Execute(out recordsAffected);

					table = dataSet.Tables[tableName];
					// The table is removed from the returned DataSet because a DataTable can
					// belong to only one DataSet, and the caller adds it to the cache's DataSet.
					dataSet.Tables.Remove(table);
				}
				finally
				{
					acc.Provider.ReleaseConnection(connection);
				}

			}
			return table;
		}

		private void DoDispose()
		{
			if (_desktopDispatcher != null)
				_desktopDispatcher.UnRegisterAll();
		}
	}
	#endregion ReadCache class

	/// <summary>
	/// Compares strings by building a sort key for each and comparing the keys case-insensitively
	/// under the current thread's culture.
	/// </summary>
	public sealed class SectionedComparer : System.Collections.IComparer 
	{
		private static readonly Int32 LETTER	= 0;
		private static readonly Int32 NUMBER	= 1;
		private static readonly Int32 SEPARATOR	= 2;
		/// <summary>
		/// Default number of segments in a key, and the pad width of the first segment.
		/// </summary>
		private static readonly Int32 MAX_LENGTH=12;
		private Int32 _maxLength=MAX_LENGTH;

		public SectionedComparer(Int32 maxLength)
		{
			MaxLength = maxLength;
		}

		public SectionedComparer() { }

		public Int32 MaxLength
		{
			get { return _maxLength; }
			set { _maxLength = value; }
		}

		public Int32 Compare(object x, object y)
		{
			return SectionedCompare(x as String, y as String);
		}

		private Int32 SectionedCompare(String s1, String s2)
		{
			return String.Compare
				(
				SortKey(s1),
				SortKey(s2),
				true,
				System.Threading.Thread.CurrentThread.CurrentCulture);
		}

		private String SortKey(String s)
		{
			// Each run of '!' padding is replaced by '!', the character 127 minus the run length,
			// and '\0'. Runs of 3 and 2 become characters 124 and 125, so more padding still sorts
			// first. For example, "!!!12" sorts before "!!123", just as the uncompressed keys
			// would.
			String uncompressed = UncompressedSortKey(s);
			Int32 length = uncompressed.Length;
			String compressed = "";
			Int32 shoutCount = 0;
			for (Int32 pos=0;pos<length;pos++)
			{
				if ('!' == uncompressed[pos])
				{
					shoutCount++;
					continue;
				}
				if (shoutCount>0) // saw some shouts
				{
					compressed += GetCompressedString(shoutCount);
					shoutCount=0;
				}
				compressed += uncompressed[pos];
			}
			if (shoutCount>0)
			{
				compressed += GetCompressedString(shoutCount);
			}
			return compressed;
		}

		private String GetCompressedString(Int32 numShouts)
		{
			char[] chars = new char[3];
			chars[0]='!';
			chars[1]=Convert.ToChar(127-numShouts);
			chars[2]='\0';
			return new String(chars);
		}

		private String UncompressedSortKey(String s)
		{
			// The key has _maxLength segments. Segment i is padded with '!' to _maxLength - i
			// characters: on the left when it starts with a digit, so that "9" sorts before "10",
			// and on the right otherwise. Each segment is followed by its normalized separator, or
			// '!' when none follows. A lone letter gets a '!' in front while the width is above 1.
			// With a width of 12, "AB-12" gives "AB" padded right to 12, then "-", then "12"
			// padded left to 11, then "!". After that come empty segments of '!' with widths 10
			// down to 1. Any text past the last segment does not take part in the key.
			String key = String.Empty;
			String temp = s;
			String section = GetFirstSection(temp);
			if (section.Length > 0 && SEPARATOR == CharType(section[0]))
			{ // we have a leading separator, so make sure it sorts higher than others
				ExtractSection(ref temp);
				key = " ";
			}
			for (Int32 number=0;number<_maxLength;number++)
			{
				String seg = ExtractSection(ref temp);
				String sep = ExtractSeparator(ref temp);
				Int32 padLength = _maxLength - number;
				if (seg.Length == 1 && LETTER == CharType(seg[0]) && padLength > 1)
					seg = "!" + seg;
				Boolean padLeft = seg.Length > 0 && Char.IsNumber(seg[0]);
				seg = PadString(seg, padLength, padLeft);
				key += seg;
				key += sep;
			}
			return key;
		}

		private String GetFirstSection(String temp)
		{
			// Returns the longest prefix whose characters all share one CharType, or an empty
			// string for empty input.
			String first = String.Empty;
			Int32 length = temp.Length;
			if (length == 0)
				return first;
			Int32 firstLength = 0;
			int  first_type = CharType(temp[0]);
			for (Int32 pos=0;pos<length;pos++)
			{
				if (first_type != CharType(temp[pos]))
					break;
				firstLength++;
			}
			first = temp.Substring(0, firstLength);
			return first;
		}

		private int CharType(char ch)
		{
			// Letters are LETTER; digits and other characters that are letters or digits but not
			// letters are NUMBER; everything else is SEPARATOR.
			if (Char.IsLetter(ch))
				return LETTER;
			if (Char.IsLetterOrDigit(ch))
				return NUMBER;
			return SEPARATOR;
		}

		private String ExtractSection(ref String temp)
		{
			String first = GetFirstSection(temp);
			temp = temp.Substring(first.Length);
			return first;
		}

		private String ExtractSeparator(ref String temp)
		{
			// Consumes the whole separator run but returns one character for it, chosen by the
			// group of its first character. For example, "~" gives "-", "," gives ".", "\" gives
			// "/", ";" gives ":", "(" gives "[" and ")" gives "]". A character in none of the
			// groups is kept as it is.
			String sep="!";  // goes first during a string comparison
			Int32 length = temp.Length;
			if (length == 0)
				return sep;
			String first = GetFirstSection(temp);
			if (first.Length == 0 || SEPARATOR != CharType(first[0]))
				return sep;
			first = ExtractSection(ref temp);
			sep = first.Substring(0,1); // if not covered below
			String[] szseps = {"-~_", "\"',.^`|", "\\/", ":;", "([<{", ")]>}"};
			String[] sznewseps = {"-", ".", "/", ":", "[", "]"};
			for (Int32 pos=0;pos<szseps.Length;pos++)
			{
				if (szseps[pos].IndexOf(first[0]) >=0)
				{
					sep = sznewseps[pos];
					break;
				}
			}
			return sep;
		}

		private String PadString(String str, int length, bool padLeft)
		{
			// Pads with '!' up to the requested length and never shortens a longer string.
			System.Text.StringBuilder sb = new System.Text.StringBuilder(str);
			while (sb.Length < length)
			{
				if (padLeft)
					sb.Insert(0,'!');
				else
					sb.Append('!');
			}
			return sb.ToString();
		}
	}

	/// <summary>
	/// Handler signature for the connection manager's AccountingDataRefreshed event.
	/// </summary>
	internal delegate void DataRefreshedHandler(object sender, System.EventArgs args);

}
