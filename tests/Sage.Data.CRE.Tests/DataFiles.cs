using System.Collections.Generic;
using System.IO;
using Sage.Data.CRE.Transactional;

namespace Sage.Data.CRE
{
	/// <summary>
	/// What the test data is made with, through the engine's own calls on the stand-in store:
	/// dictionaries (XioDictionaryFile.Create) from definitions, and records of data files through a
	/// Transactional connection's cursors.
	/// </summary>
	internal static class DataFiles
	{
		public delegate void FieldChange(ref FieldDef field);

		/// <summary>
		/// A Transactional connection over a folder's data files, as the engine serves them.
		/// </summary>
		public static IDataConnection Open(string folder)
		{
			IDataConnection con = ConnectionFactory.CreateConnection("Estimating Database");
			con.DatabaseQualifier = folder;
			con.Open();
			return con;
		}

		/// <summary>
		/// Inserts one record of name/value pairs through a cursor of the connection.
		/// </summary>
		public static void Insert(IDataConnection con, string table, params object[] values)
		{
			using (IDataCursor cursor = con.CreateCursor(table, CursorMode.ReadWrite, true))
			{
				cursor.RecordBuffer.Clear();
				for (int i = 0; i < values.Length; i += 2)
				{
					cursor.RecordBuffer[(string)values[i]] = values[i + 1];
				}
				((IDataChange)cursor).Insert();
			}
		}

		public static void Dictionary(DataFolder df, string path, List<object> defs)
		{
			XioDictionaryFile dct = new XioDictionaryFile(df);
			dct.Create(path, CursorMode.ReadWrite, defs.ToArray());
			dct.Close();
		}

		/// <summary>
		/// The definitions of a dictionary of one file: its FileDef, then for each record (a
		/// description, its number of key fields and its fields) a RecordDef and FieldDefs. A field
		/// is "NAME TYPE [Description]", TYPE being A&lt;length&gt; text, P&lt;length&gt; a phone
		/// number, S&lt;bytes&gt; or U&lt;bytes&gt; a signed or unsigned whole number,
		/// D&lt;places&gt; a decimal number of 10 digits, B a check box, L a list, T a date.
		/// </summary>
		public static List<object> Definitions(string app, char type, string description, params object[] records)
		{
			List<object> defs = new List<object>();
			FileDef file = new FileDef();
			file.FileID = 1;
			file.AppAbbr = app;
			file.FileType = type;
			file.FileDescription = description;
			defs.Add(file);
			for (int r = 0; r < records.Length; r += 3)
			{
				string[] fields = (string[])records[r + 2];
				RecordDef rd = new RecordDef();
				rd.FileID = 1;
				rd.RecordID = r / 3 + 1;
				rd.RecordDescription = (string)records[r];
				rd.StartField = file.NumFields + 1;
				rd.NumFields = fields.Length;
				rd.NumKeyFields = (int)records[r + 1];
				defs.Add(rd);
				foreach (string spec in fields)
				{
					string[] parts = spec.Split(new char[] { ' ' }, 3);
					char kind = parts[1][0];
					int size = parts[1].Length > 1 ? int.Parse(parts[1].Substring(1)) : 1;
					FieldDef f = new FieldDef();
					f.FileId = 1;
					f.FieldId = ++file.NumFields;
					f.FieldName = parts[0];
					f.FieldDescription = parts.Length > 2 ? parts[2] : parts[0];
					f.ClassType = 2;
					f.ClassNum = rd.RecordID;
					f.PrimaryKeyField = f.FieldId < rd.StartField + rd.NumKeyFields;
					f.FieldType = kind == 'A' ? "X_ALPHA" : kind == 'P' ? "X_PHONE" : kind == 'B' ? "X_CHECKBOX" : kind == 'L' ? "X_LIST" : kind == 'T' ? "X_DATE" : "X_NUMERIC";
					f.FieldLength = kind == 'D' ? 10 : size;
					f.Bytes = kind == 'D' ? 8 : kind == 'L' ? 2 : size;
					f.NumericSigned = kind != 'U';
					f.NumericDecimalPlaces = kind == 'D' ? size : 0;
					defs.Add(f);
				}
				file.NumRecords++;
			}
			defs[0] = file;
			return defs;
		}

		public static void Change(List<object> defs, string name, FieldChange change)
		{
			int i = defs.FindIndex(d => d is FieldDef && ((FieldDef)d).FieldName == name);
			FieldDef f = (FieldDef)defs[i];
			change(ref f);
			defs[i] = f;
		}
	}
}
