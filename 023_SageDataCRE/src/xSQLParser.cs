/*
 * Splits a script into statements at blank lines and turns each into a StoredProcedure by regex
 * matching. Lines starting with "--" form the statement's comment block, and other non-blank lines
 * are joined with spaces into RawText. Each statement is checked for a CREATE PROCEDURE header and
 * parameter list. It is then tried as SELECT/UNLOCK, UPDATE, DELETE, INSERT and CREATE FILE in
 * that order until one form fits, and last scanned for WHERE and ORDER BY. Problems go to each
 * procedure's error list and Valid flag, except duplicate field aliases, which throw. Results
 * accumulate in one list per parser instance.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Text.RegularExpressions;

namespace Sage.Data.CRE
{
	internal class xSQLParser
	{
		/// <summary>
		/// Example: "-- all customers\nSELECT * FROM Customer\n\nDELETE FROM Orders" gives two
		/// procedures, the first with comment "-- all customers". Trim also strips the "\r" of CRLF
		/// endings.
		/// </summary>
		public ArrayList Parse(string storedProcedures)
		{
			// parse out line by line
			// trim each line

			string[] splitProcedures = storedProcedures.Split('\n');
			string rawProc = string.Empty;
			string origText = string.Empty;
			string commentString = string.Empty;

			foreach(string line in splitProcedures)
			{
				string curLine = line.Trim();

				// Comment lines do not end a statement; comments placed after code join the same
				// block.
				if(curLine.StartsWith("--") )
				{
					commentString = commentString + curLine + "\r\n";
				}
				else if(curLine.Length > 0)
				{
					rawProc += (" " + curLine);
					// The original text keeps each line untrimmed for display.
					origText += string.Format("\n{0}",line);
				}
				else
				{
					// A blank line closes the current statement; consecutive blank lines only
					// produce empty text, which CleanAndAddRawProcedure skips.
					CleanAndAddRawProcedure(rawProc, origText, commentString);
					rawProc = string.Empty;
					commentString = string.Empty;
					origText = string.Empty;
				}
			}

			// Flushes the last statement when the input does not end with a blank line.
			CleanAndAddRawProcedure(rawProc, origText, commentString);

			return _storedProcedures;
		}

		private void CleanAndAddRawProcedure(string currentProc, string originalText, string commentBlock)
		{
			// A comment-only block has empty text and is dropped together with its comments.
			if(currentProc.Length == 0) return;

			if(commentBlock.EndsWith("\r\n"))
				commentBlock = commentBlock.Substring(0,commentBlock.Length-2);
			else if(commentBlock.EndsWith("\n"))
				commentBlock = commentBlock.Substring(0,commentBlock.Length-1);

			// Lines were already trimmed, so only interior carriage returns and tabs remain to
			// become spaces.
			currentProc = currentProc.Replace("\r"," ");
			originalText = originalText.Replace("\r","");

			currentProc = currentProc.Replace("\t", " ");
			StoredProcedure rawProc = new StoredProcedure();
			// Removes the space that Parse puts before the first joined line.
			currentProc = currentProc.TrimStart();

			rawProc.CommentBlock = commentBlock;
			rawProc.RawText = currentProc;
			rawProc.OriginalText = originalText;

			Parse(rawProc);

			_storedProcedures.Add( rawProc );
		}

		/// <summary>
		/// SELECT is tried first, and each later form runs only while the type is still GARBAGE, so
		/// the first form to match decides the type; the WHERE scan runs for every type.
		/// </summary>
		private void Parse(StoredProcedure p)
		{
			p.Valid = true;
			GetName(p);
			GetParameters(p);
			GetSelectValue(p);
			if(p.TypeOfQuery == StoredProcedure.QueryType.GARBAGE)
				IsUpdateQuery(p);
			if(p.TypeOfQuery == StoredProcedure.QueryType.GARBAGE)
				IsDeleteQuery(p);
			if(p.TypeOfQuery == StoredProcedure.QueryType.GARBAGE)
				IsInsertQuery(p);
			if(p.TypeOfQuery == StoredProcedure.QueryType.GARBAGE)
				IsCreateQuery(p);
			GetWhereLogic(p);

			// Every statement needs a CREATE PROCEDURE header, since that header is the only
			// source of a name.
			if(p.Name.Length == 0)
			{
				p.ErrorList.Add("StoredProcedure is missing name. Syntax is [CREATE PROCEDURE spName (@Param1 dataType[(size)], @Param2 dataType[(size)]) AS] SELECT|UPDATE|DELETE|INSERT");
				p.Valid = false;
			}
			if(p.TypeOfQuery == StoredProcedure.QueryType.GARBAGE)
			{
				p.ErrorList.Add(string.Format("Illformed query: {0}\r\n. SQL parser cannot parse the query. Syntax is [CREATE PROCEDURE spName (@Param1 dataType[(size)], @Param2 dataType[(size)]) AS] SELECT|UPDATE|DELETE|INSERT", p.RawText));
				p.Valid = false;
			}
		}

		private void GetName(StoredProcedure rawProc)
		{
			// Requires a parenthesized list before AS: "CREATE PROCEDURE GetAll () AS SELECT ..."
			// gives "GetAll", while a header without parentheses yields no name.
			Regex r = new Regex(@"(?i)CREATE[ ]+PROCEDURE[ ]+([a-zA-Z0-9_]*)[ ]*\(.*\)[ ]*AS");

			Match m = r.Match(rawProc.RawText);

			if(m.Success)
			{
				rawProc.Name = m.Groups[1].Value;
			}
		}

		private void GetParameters(StoredProcedure rawProc)
		{
			// Lazy: spans from the first "(" to the first ")" that is followed by AS.
			Regex r = new Regex(@"(?i)\((.*?)\)[ ]*AS");

			Match m = r.Match(rawProc.RawText);

			if(m.Success)
			{
				string parameters = m.Groups[1].Value;
				// An empty list "()" yields one empty entry, which is skipped. A parameter that
				// fails to initialize is still added after its error is recorded.
				string[] paramList = parameters.Split(',');
				foreach(string s in paramList)
				{
					if(s.Length>0)
					{
						SQLParameter p = new SQLParameter();
						if(!p.Initialize(s))
						{
							rawProc.Valid = false;
							rawProc.ErrorList.Add(string.Format("Parameter format is invalid for param {0}.  Format is @ParamName datatype[(size)]", s));
						}
						rawProc.Parameters.Add( p );
					}
				}
			}
		}

		private ArrayList ParseOutTables(string[] tables, StoredProcedure rawProc)
		{
			ArrayList strippedTables = new ArrayList();

			foreach(string s in tables)
			{
				string table = s.Trim();

				// "@@name" loses only one "@" and is kept as "@name" with no template check.
				if(table.StartsWith("@@"))
				{
					table = table.Remove(0,1);
				}
				else if(table.StartsWith("@"))
				{
					table = table.Remove(0,1);

					// Example: "@T<Customer>" becomes "__paramT<Customer>", whose template
					// "Customer" differs from the text, so it passes; a bare "@T" comes back as
					// itself and is rejected.
					table = "__param" + table;

					string templateName = rawProc.GetTemplateFromTableParameter(table);

					if(templateName == table || templateName.Length==0)
					{
						rawProc.ErrorList.Add("Parameterized table is not in the correct format.  Format is \"@parameter<templatetable>\"");
						rawProc.Valid = false;
					}
				}
				
				strippedTables.Add( table.Trim() );
			}

			return strippedTables;
		}

		private void GetTableAliases(StoredProcedure rawProc)
		{
			// The greedy original splits at the last AS. "Customer AS c" maps c to Customer and
			// the table list keeps "c"; Hashtable.Add throws if the same alias, ignoring case,
			// appears twice.
			Regex r = new Regex(@"(?i)(?'original'.*)[ ]+AS[ ]+(?'alias'.*)");
			ArrayList newTables = new ArrayList();

			foreach(string t in rawProc.TableNames)
			{
				Match m = r.Match(t);
				if(m.Success)
				{
					string original = m.Groups["original"].Value.Trim();
					string alias = m.Groups["alias"].Value.Trim();

					rawProc.TableAliasHash.Add(alias, original);
					newTables.Add( alias );
				}
				else
				{
					newTables.Add( t );
				}
			}
			
			rawProc.TableNames = newTables;
		}

		private void GetFieldAliases(StoredProcedure rawProc)
		{
			Regex r = new Regex(@"(?i)(?'original'.*)[ ]+AS[ ]+(?'alias'.*)");
			StringCollection newFields = new StringCollection();

			foreach(string t in rawProc.SelectFields)
			{
				Match m = r.Match(t);
				if(m.Success)
				{
					string original = m.Groups["original"].Value.Trim();
					string alias = m.Groups["alias"].Value.Trim();

					// Unlike table aliases, the field list keeps the original ("Name AS n" stores
					// "Name") and the alias lives only in the hash. These two checks throw
					// DataException out of Parse instead of recording an error.
					if(rawProc.FieldAliasHash.ContainsKey(alias))
						throw new System.Data.DataException( string.Format("Field alias {0} can only be used once.", alias) );
					if(rawProc.FieldAliasHash.ContainsValue(original))
						throw new System.Data.DataException( string.Format("Fields cannot be aliased more than once in a query.") );

					rawProc.FieldAliasHash.Add(alias, original);
					newFields.Add( original );
				}
				else
				{
					newFields.Add( t );
				}
			}
			
			rawProc.SelectFields = newFields;	
		}

		private void GetWhereLogic(StoredProcedure rawProc)
		{
			// Example: "... WHERE Id = @Id ORDER BY Name" gives where "Id = @Id" and order by
			// "Name". Text with only ORDER BY matches the first alternative and leaves the where
			// clause empty. The WHERE of UPDATE and DELETE statements matches too.
			Regex r = new Regex(@"(?i)ORDER BY[ ]+(?'orderbyclause'.*)|(?i)WHERE[ ]+(?'whereclause'.*)[ ]+ORDER BY[ ]+(?'orderbyclause'.*)|(?i)WHERE[ ]+(?'whereclause'.*)");

			Match m = r.Match(rawProc.RawText);
				
			if(m.Success)
			{
				rawProc.WhereClause = m.Groups["whereclause"].Value;
				rawProc.OrderByClause = m.Groups["orderbyclause"].Value;
				foreach(SQLParameter param in rawProc.Parameters)
				{
					String tempName = param.Name;
					tempName = StoredProcedure.TranslateParamsForDisplay( tempName );
					// Rewrites each parameter's display form (its Name with "__param" shown as
					// "@") back to Name itself.
					rawProc.WhereClause = rawProc.WhereClause.Replace(tempName, param.Name);
				}

				// Escapes backslashes and quotes, since the clause is later placed inside a
				// double-quoted string literal.
				rawProc.WhereClause = rawProc.WhereClause.Replace(@"\", @"\\").Replace("\"", "\\\"");
			}
		}

		private void GetSelectValue(StoredProcedure rawProc)
		{
			// Three alternatives: fields and tables ending at WHERE or ORDER BY, fields and tables
			// running to the end, or UNLOCK followed by one table. SELECT AND LOCK is tried before
			// plain SELECT.
			Regex r = new Regex(@"(?i)([ ]+|)(?'lock'SELECT AND LOCK |SELECT )[ ]*(?'distinct'DISTINCT |)[ ]*(?'selectfields'.*)[ ]+FROM[ ]+(?'tables'[@<>a-zA-Z0-9_/'\|\' ,]*?)(?'ending'WHERE |ORDER BY )|(?i)([ ]+|)(?'lock'SELECT AND LOCK |SELECT )[ ]*(?'distinct'DISTINCT |)[ ]*(?'selectfields'.*)[ ]+FROM[ ]+(?'tables'[@<>a-zA-Z0-9_/'\|\' ,]*)|(?i)([ ]+|)(?'lock'UNLOCK)[ ]+(?'tables'[@<>a-zA-Z0-9_/'\|\']*)");

			Match m = r.Match(rawProc.RawText);

			if(m.Success)
			{
				// UNLOCK also lands here as a SELECT, with an empty select statement and so an
				// empty field list.
				rawProc.TypeOfQuery = StoredProcedure.QueryType.SELECT;
				rawProc.SelectStatement = m.Groups["selectfields"].Value.Trim();
				string distinct = m.Groups["distinct"].Value.ToUpper();
				string ending = m.Groups["ending"].Value.ToUpper();

				if(distinct == "DISTINCT ")
				{
					rawProc.Distinct = true;
				}

				string lockString = m.Groups["lock"].Value.ToUpper();

				if(lockString.ToUpper() == "SELECT AND LOCK ")
				{
					rawProc.Lock = StoredProcedure.LockAction.LOCK;
				}
				else if(lockString.ToUpper() == "UNLOCK")
				{
				    rawProc.Lock = StoredProcedure.LockAction.UNLOCK;
				}

				StringCollection sc = new StringCollection();
				// Blank pieces from stray commas are skipped, and parameters are rewritten as in
				// GetWhereLogic.
				foreach(string s in (rawProc.SelectStatement.Split(',')))
				{
					if(s.Trim().Length == 0) continue;

					string temp = s.Trim();
					foreach(SQLParameter param in rawProc.Parameters)
					{
						String tempName = param.Name;
						tempName = StoredProcedure.TranslateParamsForDisplay( tempName );
						temp = temp.Replace(tempName, param.Name);
					}
					sc.Add( temp );
				}
				rawProc.SelectFields = sc;

				string[] tables = m.Groups["tables"].Value.Split(',');

				// Aliases are resolved only after the tables and fields are filled in.
				rawProc.TableNames = ParseOutTables(tables, rawProc);
				GetTableAliases(rawProc);
				GetFieldAliases(rawProc);

			}

			// Runs for every statement; without parentheses in SelectStatement it changes nothing.
			CheckForAggregateFunctions(rawProc);
		}

		private string SetupParam(string param, string wrap)
		{
			// Example: "@F" gives "__paramF", while "cust" with a quote wrap gives "\"cust\"".
			if(param.Substring(0,1) == "@")
				return string.Format("__param{0}", param.Remove(0,1));
			else
				return string.Format("{0}{1}{0}", wrap, param);
		}

		private void CheckForAggregateFunctions(StoredProcedure rawProc)
		{
			// Select avg(Balance) from customer

			Regex r = new Regex(@"(?i)(.*)\((.*)\)");
			Match m = r.Match( rawProc.SelectStatement );

			if(m.Success)
			{
				// Valid aggregate function, however will not work with more than 1 select field
				string[] parts = (rawProc.SelectStatement).Split(',');
				// Any comma in the statement, inside or outside the parentheses, ends the check
				// here with an error.
				if(parts.Length > 1)
				{
					rawProc.Valid = false;
					rawProc.ErrorList.Add(string.Format("Aggregate functions may only contain 1 parameter and cannot be combined with any other field in the SELECT clause:... {0} ...", rawProc.SelectStatement));
					return;
				} 

				string function = m.Groups[1].Value;
				string parameter = m.Groups[2].Value;

				// The field list is cut down to the bare argument, so only Aggregate records the
				// function.
				rawProc.SelectStatement = parameter;
				rawProc.SelectFields.Clear();
				rawProc.SelectFields.Add( parameter );
				
				function = function.ToUpper();
					
				// Enum field lookup is case-sensitive, hence the uppercasing: "avg" finds AVG. An
				// unknown name leaves Aggregate at NONE and records an error.
				System.Reflection.FieldInfo fieldInfo = rawProc.Aggregate.GetType().GetField(function);

				if(fieldInfo != null)
					rawProc.Aggregate = (StoredProcedure.AggregateFunction)fieldInfo.GetValue(fieldInfo);
				else
				{
					rawProc.Valid = false;
					rawProc.ErrorList.Add(string.Format("Invalid aggregate function: {0}", function) );
				}
				// Only COUNT may take "*".
				if( (parameter == "*" && rawProc.Aggregate != StoredProcedure.AggregateFunction.COUNT ) || 
					(parameter.IndexOf(",") != -1) )
				{
					rawProc.Valid = false;
					rawProc.ErrorList.Add(string.Format("{0} can only take a single argument and * is not allowed.", function));
				}
			}
		}

		private void IsCreateQuery(StoredProcedure rawProc)
		{
			// Expected form is CREATE FILE "name" WITH "dictionary[, code]". Example: CREATE FILE
			// "@F" WITH "Dict, 5" gives FileName "__paramF", DictionaryName "\"Dict\"" and
			// FileCode "5".
			Regex r = new Regex(@"(?i)CREATE FILE[ ]+\""(?'filename'.*)\""[ ]+WITH[ ]+\""(?'settings'.*)\""");

			Match m = r.Match(rawProc.RawText);

			if(m.Success)
			{
				rawProc.TypeOfQuery = StoredProcedure.QueryType.CREATE;
				string filename = m.Groups["filename"].Value;
				rawProc.FileName = SetupParam(filename, "\"");
				
				string rest = m.Groups["settings"].Value;
				string[] restParse = rest.Split(',');
				rawProc.DictionaryName = SetupParam(restParse[0].Trim(), "\"");

				// With one setting, or with more than two, FileCode stays "0".
				if(restParse.Length == 2)
					rawProc.FileCode = SetupParam(restParse[1].Trim(), "");
			}
		}

		private void IsUpdateQuery(StoredProcedure rawProc)
		{
			// The first alternative stops the SET clauses at the last " WHERE"; the second runs
			// them to the end and allows no spaces in the table list.
			Regex r = new Regex(@"(?i)UPDATE[ ]+(?'tables'[@<>a-zA-Z0-9_/'\| ,]*)[ ]+SET[ ]+(?'setclauses'.*)[ ]+WHERE|(?i)UPDATE[ ]+(?'tables'[@<>a-zA-Z0-9_/'\|,]*)[ ]+SET[ ]+(?'setclauses'.*)");

			Match m = r.Match(rawProc.RawText);

			if(m.Success) 
			{
				rawProc.TypeOfQuery = StoredProcedure.QueryType.UPDATE;
				string[] tables = m.Groups["tables"].Value.Split(',');
				rawProc.TableNames = ParseOutTables(tables,rawProc);

				string rawSets = m.Groups["setclauses"].Value;
				string[] setValues = rawSets.Split(',');
				foreach(string str in setValues)
				{
					string[] templist = str.Split('=');
					// Each comma-separated piece must hold exactly one "=": "Name=@N, Age=3" gives
					// fields Name and Age with values "3" and @N rewritten.
					if(templist.Length != 2)
					{
						rawProc.ErrorList.Add("SET format is incorrect.  Syntax is UPDATE TableName SET [Field1=Param|Constant], [Field2=Param|Constant] [WHERE ...]");
						rawProc.Valid = false;

					}
					else
					{
						rawProc.FieldNames.Add(templist[0].Trim());
						string tempValue = templist[1].Trim();
						foreach(SQLParameter param in rawProc.Parameters)
						{
							String tempName = param.Name;
							tempName = StoredProcedure.TranslateParamsForDisplay( tempName );
							tempValue = tempValue.Replace(tempName, param.Name);
						}
						rawProc.FieldValues.Add(tempValue);
					}
				}
			}
		}

		private void IsDeleteQuery(StoredProcedure rawProc)
		{
			// Named groups are numbered from 1 when there is no unnamed group, so Groups[1] is
			// tablenames in either alternative.
			Regex r = new Regex(@"(?i)DELETE[ ]+FROM[ ]+(?'tablenames'[@<>a-zA-Z0-9_/'\| ,]*)[ ]+WHERE|(?i)DELETE[ ]+FROM[ ]+(?'tablenames'[@<>a-zA-Z0-9_/'\| ,]*)[ ]*");

			Match m = r.Match(rawProc.RawText);

			if(m.Success)
			{
				rawProc.TypeOfQuery = StoredProcedure.QueryType.DELETE;
				string[] names = m.Groups[1].Value.Split(',');
				rawProc.TableNames = ParseOutTables(names,rawProc);
			}
		}

		private void IsInsertQuery(StoredProcedure rawProc)
		{
			// Example: "INSERT INTO Customer (Name, Age) VALUES (@N, 3)" gives fields Name and
			// Age, and values "3" and @N rewritten as in GetWhereLogic.
			Regex r = new Regex(@"(?i)INSERT[ ]+INTO[ ]+([@<>a-zA-Z0-9_/'\| ,]*)[ ]*\((.*)\)[ ]*VALUES[ ]*\((.*)\)");
			
			Match m = r.Match(rawProc.RawText);

			if(m.Success)
			{
				rawProc.TypeOfQuery = StoredProcedure.QueryType.INSERT;
				string[] names = m.Groups[1].Value.Split(',');
				rawProc.TableNames = ParseOutTables(names,rawProc);
				string[] fields = m.Groups[2].Value.Split(',');
				string[] values = m.Groups[3].Value.Split(',');
				
				foreach(string s in fields)
				{
					rawProc.FieldNames.Add( s.Trim() );
				}
				foreach(string s in values)
				{
					string tempValue = s.Trim();
					foreach(SQLParameter param in rawProc.Parameters)
					{
						String tempName = param.Name;
						tempName = StoredProcedure.TranslateParamsForDisplay( tempName );
						tempValue = tempValue.Replace(tempName, param.Name);
					}
					rawProc.FieldValues.Add( tempValue );
				}
			}
		}

		/// <summary>
		/// Every Parse call on this instance shares the list, so a reused parser also returns
		/// earlier procedures.
		/// </summary>
		private ArrayList _storedProcedures = new ArrayList();
	}
}
