/*
 * Turns a parsed stored procedure into a CodeDom method. GenerateNamespace and GenerateClass build
 * the container. GenerateCode stores the connection and the procedure in two fields that every
 * later helper reads, so it must run before any of them. It then adds attributes for the selected
 * columns, the first table and the raw query, declares the parameters, checks that each table
 * exists and dispatches on the query type to an Add*Code method. Each Add*Code method builds text
 * fragments, and AddMethodText pastes them into the {n} placeholders of an embedded template,
 * appending the result as one statement; problems found inside generation are caught and recorded
 * on the procedure's ErrorList and Valid flag.
 */
using System;
using System.CodeDom;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.IO;
using System.Reflection;

namespace Sage.Data.CRE
{
	/// <summary>
	/// Summary description for xSQLCodeGenerator.
	/// </summary>
	internal class xSQLCodeGenerator
	{
		public xSQLCodeGenerator()
		{
		}

		// Module wide variables...
		private StoredProcedure		_sourceProcedure = null;
		/// <summary>
		/// Together with _sourceProcedure above, this is set by GenerateCode; ValidTableName and
		/// GetFieldObject query it, so neither may be called before GenerateCode.
		/// </summary>
		private IDataBridge			_dbConnection = null;
	
		/// <summary>
		/// Builds an empty namespace carrying the using directives that the generated code is
		/// compiled against; classes are added to it through GenerateClass.
		/// </summary>
		public CodeNamespace GenerateNamespace(string nameSpace)
		{
			CodeNamespace cns = new CodeNamespace(nameSpace);
			cns.Imports.Add(new CodeNamespaceImport("System"));
			cns.Imports.Add(new CodeNamespaceImport("System.Collections"));
			cns.Imports.Add(new CodeNamespaceImport("System.Data"));
			cns.Imports.Add(new CodeNamespaceImport("Sage.Data.CRE"));
			cns.Imports.Add(new CodeNamespaceImport("Sage.LiveCode.CodeSpace"));
			cns.Imports.Add(new CodeNamespaceImport("System.Collections.Specialized"));
			return cns;
		}

		/// <summary>
		/// Creates a public class and registers it in the namespace as a side effect, so calling it
		/// twice with the same name adds two declarations.
		/// </summary>
		public CodeTypeDeclaration GenerateClass(CodeNamespace nameSpace, string className)
		{
			CodeTypeDeclaration cls = new CodeTypeDeclaration(className);
			cls.IsClass = true;
			cls.Attributes = MemberAttributes.Public;
			nameSpace.Types.Add(cls);
			return cls;
		}

		/// <summary>
		/// Null arguments throw. After that, problems are reported through sourceProcedure.Valid
		/// and ErrorList, and the built method is stored in sourceProcedure.Code only if no
		/// exception escapes the try block below.
		/// </summary>
		public void GenerateCode (IDataBridge dbConnection, StoredProcedure sourceProcedure)
		{
			if (dbConnection == null) 
			{
				throw new xSQLCodeGeneratorException("Databridge connection missing.");
			}
			if (sourceProcedure == null) 
			{				
				throw new xSQLCodeGeneratorException("invalid source procedure.");
			}

			_dbConnection = dbConnection;
			_sourceProcedure = sourceProcedure;

			CodeMemberMethod method = new CodeMemberMethod();
			// The method is static, so the generated code holds no instance state; the connection
			// is passed in as a parameter instead.
			method.Attributes = MemberAttributes.Public | MemberAttributes.Static | MemberAttributes.Final;

			//Add the StoredProcedureColumns attribute
			if ( _sourceProcedure.SelectFields.Count > 0 )
			{            
				// Each select field is trimmed, wrapped in double quotes and emitted verbatim as
				// an array element, so " Name " becomes "Name".
				CodeArrayCreateExpression StoredProcedureColumns1 = new CodeArrayCreateExpression(typeof(string),sourceProcedure.SelectFields.Count);
				foreach(string s in sourceProcedure.SelectFields)
				{
					StoredProcedureColumns1.Initializers.Add(new CodeSnippetExpression("\"" + s.Trim() + "\""));
				}
				method.CustomAttributes.Add( new CodeAttributeDeclaration("StoredProcedureColumns", new CodeAttributeArgument[] {
									new CodeAttributeArgument(StoredProcedureColumns1)
							} ) );
			}//Add the StoredProcedureTableName attribute
			// Only the first table name is recorded, even for a query over several tables.
			if ( _sourceProcedure.TableNames.Count > 0 )
			{                
				method.CustomAttributes.Add( new CodeAttributeDeclaration("StoredProcedureTableName", new CodeAttributeArgument[] {
									new CodeAttributeArgument( new CodeSnippetExpression("\"" +  sourceProcedure.TableNames[0].ToString() + "\"") )
								} ) );
			}
			//Add StoredProcedureOriginalSQLQuery attribute(s)
			// Breaking into 2k string chuncks
			AddOriginalQueryAttribute(method);

			method.Name = _sourceProcedure.Name;
			//Set the returntype to (DataSet) IF we are doing a query
			if (_sourceProcedure.TypeOfQuery == StoredProcedure.QueryType.SELECT)
			{
				// Only SELECT returns a DataSet; all other query types generate a void method.
				method.ReturnType = new CodeTypeReference(typeof(DataSet));
			}
			else
			{
				method.ReturnType = new CodeTypeReference(typeof(void));
			}
			// Create parameters
			foreach (SQLParameter parm in _sourceProcedure.Parameters)
			{
				// Each SQL parameter becomes a typed method parameter, in declaration order, ahead
				// of the two fixed parameters added below.
				CodeParameterDeclarationExpression frameParm = new CodeParameterDeclarationExpression(parm.DataType,parm.Name);
				method.Parameters.Add(frameParm);
			}
			//Always add in the databridge connection
			CodeParameterDeclarationExpression connectionParm = new CodeParameterDeclarationExpression(typeof(IDataBridge), "dbconnection");
			// The name dbconnection is fixed because ResolveTableNames emits code that calls
			// dbconnection.GetTableName.
			method.Parameters.Add(connectionParm);	
			// Always add in a records affected parm.
			CodeParameterDeclarationExpression recordsAffectedParm = new CodeParameterDeclarationExpression(typeof(int), "recordsaffected");
			// recordsaffected is an out parameter, so every template body must assign it before
			// returning or the generated method will not compile.
			recordsAffectedParm.Direction = System.CodeDom.FieldDirection.Out;
			method.Parameters.Add(recordsAffectedParm);

			// Any exception below, including the one GetVerifiedFieldInfo throws, is caught at the
			// end. The message is added only while Valid is still true, because paths that already
			// set Valid to false have logged their own error.
			try
			{
				bool TableExists = true;

				//Hack to handle database.schema.table(tablename)
				//confirm that is was found
				foreach (string table in _sourceProcedure.TableNames)
				{
					// An alias key is first mapped to the table it stands for and then to its
					// template table before the database is asked whether it exists.
					string templateTable = GetFullTableParameter(table);
					TableExists = ValidTableName(_sourceProcedure.GetTemplateFromTableParameter(templateTable));
        
					if (!TableExists)
					{
						_sourceProcedure.ErrorList.Add(string.Format("Bad Table: {0}", table));
						_sourceProcedure.Valid = false;
						// Stops at the first missing table. TableExists stays false, so no body is
						// generated, but Code is still assigned with the signature and attributes.
						break;
					}
				}                

				//if it exists generate the code
				if (TableExists)
				{
					// A query type without a case here leaves the method without a body.
					switch (_sourceProcedure.TypeOfQuery)
					{
						case StoredProcedure.QueryType.SELECT:
							AddSelectCode(method);
							break;
						case StoredProcedure.QueryType.CREATE:
							AddCreateCode(method);
							break;
						case StoredProcedure.QueryType.INSERT:
							AddInsertCode(method);
							break;
						case StoredProcedure.QueryType.UPDATE:
							AddUpdateCode(method);
							break;
						case StoredProcedure.QueryType.DELETE:
							AddDeleteCode(method);
							break;
					}
				}

				_sourceProcedure.Code = method;
			}
			catch (Exception ex)
			{
				if (_sourceProcedure.Valid)
				{
					_sourceProcedure.Valid = false;
					_sourceProcedure.ErrorList.Add(string.Format("Exception thrown: {0}", ex.Message));
				}
			}
            
		}

		// Select Procedure Add Source Code
		//--------------------------------------
		private void AddSelectCode(CodeMemberMethod method)
		{
			// Holds one selectFields.Add line per explicit field; it stays empty when the list is
			// empty or begins with *.
			string			rtnSnip = "";

			// Allocate string collection of select fields.
			StringCollection selectFields = _sourceProcedure.SelectFields;
			// Only the first entry is compared with *, so a list such as "*, Name" is treated as
			// select-all.
			if (selectFields.Count > 0 && selectFields[0] != "*")
			{
				// Each field is verified first, and the first unknown field throws and aborts
				// generation. A Table.Field prefix is then rewritten to the table's parameter, so
				// with T mapped to parameter p, T.Amount becomes p.Amount.
				foreach (string field in selectFields)
				{
					//verify that field exists in table...					
					GetVerifiedFieldInfo(field);
					//text replacement - if fieldname consists of tablename with a digit in it, replace with parameter name
					string paramField = GetParameterizedField(_sourceProcedure.TableNames, field);
					
					// Build the add select field text.
					rtnSnip += string.Format("selectFields.Add(\"{0}\");\r\n", paramField);
				}
			}

			//Perform aggregate function if it exists 
			bool	strictCount = false;
			// strictCount comes back true only for COUNT with no where clause.
			string	aggregateFunction = GetAggregateFunction(_sourceProcedure.TableNames, selectFields, ref strictCount);

			// Deal with locking if necessary.
			string lockfunc = "LockAction.NONE";
			// Only LOCK and UNLOCK change the default; every other value emits LockAction.NONE.
			switch (_sourceProcedure.Lock)
			{
				case StoredProcedure.LockAction.LOCK:
					lockfunc = "LockAction.LOCK";
					break;
				case StoredProcedure.LockAction.UNLOCK:
					lockfunc = "LockAction.UNLOCK";
					break;
			}

			// Build the parameter list
			ArrayList parms = new ArrayList();
			foreach (String instanceName in _sourceProcedure.TableNames)
			{
				// There is one entry per table, in TableNames order, giving the parameter names
				// that fill placeholder {0}.
				parms.Add(_sourceProcedure.GetParameterFromTableParameter(instanceName));
			}
			// The names are joined with commas and no spaces, so tables with parameters a and b
			// give "a,b".
			string parmList = String.Join(",", (string[]) parms.ToArray(typeof(string)));
			
			// Arguments map by position to {0} through {11} in the template, so reordering them
			// changes which placeholder receives which fragment. The order-by clause and the
			// booleans are passed as C# literal text because they are pasted into source.
			AddMethodText(method, @"Sage.Data.CRE.Relational.SelectProcedure.txt",
										parmList,
										BreakupWhereClause(TranslateWhereClause(_sourceProcedure.TableNames, _sourceProcedure.WhereClause)),
										rtnSnip,				//{2}
										aggregateFunction,		//{3}
										GetParameterHash(),		//{4}
										"\"" + _sourceProcedure.OrderByClause + "\"",	//{5}
										(_sourceProcedure.Distinct ? "true" : "false"), //{6}
										(strictCount ? "true" : "false"),               //{7}
										lockfunc,				//{8}
										GetTableAliasHash(),		//{9}
										GetFieldAliasHash(),		//{10}
										ResolveTableNames()		//{11}
								 );
		}
		//--------------------------------------

		// Create Procedure Add Source Code
		//--------------------------------------
		private void AddCreateCode(CodeMemberMethod method)
		{	
			// The file name, dictionary name and file code fill {0} to {2} unquoted, so the
			// template decides how they appear in source.
			AddMethodText(method, @"Sage.Data.CRE.Relational.CreateProcedure.txt",
										_sourceProcedure.FileName,
										_sourceProcedure.DictionaryName,
										_sourceProcedure.FileCode);
		}		
		//--------------------------------------

		// Insert Procedure Add Source Code
		//--------------------------------------
		private void AddInsertCode(CodeMemberMethod method)
		{
			string		values = ""; 
			// FieldNames and FieldValues are parallel lists read by the same index, so FieldValues
			// needs at least as many entries as FieldNames.
			for (int i=0; i<_sourceProcedure.FieldNames.Count; i++)
			{
				ITSFieldInfo fieldInfoObj = GetVerifiedFieldInfo(_sourceProcedure.FieldNames[i].ToString());
				string fieldVal = _sourceProcedure.FieldValues[i].ToString();
				// A SQL string literal is turned into C# source here. For 'O''Brien', backslashes
				// and double quotes are escaped, the outer single quotes become double quotes and
				// the doubled quote collapses, giving "O'Brien"; values without a leading quote,
				// such as numbers, pass through as source.
				if (fieldVal.StartsWith("'"))
				{
					fieldVal = fieldVal.Replace(@"\", @"\\").Replace("\"", "\\\"");
				}
				if (fieldVal.Length > 0)
				{				
					if (fieldVal[0] == '\'')
					{
						fieldVal = fieldVal.Remove(0,1);
						fieldVal = fieldVal.Insert(0,"\"");
					}
					// This is checked separately from the opening quote, so a value that ends with
					// ' but does not start with one also gets a closing double quote.
					if (fieldVal[fieldVal.Length-1] == '\'')
					{
						fieldVal = fieldVal.Remove(fieldVal.Length-1,1);
						fieldVal = fieldVal.Insert(fieldVal.Length,"\"");
					}
					fieldVal = fieldVal.Replace("''","'");
				}
				// DateTime values are converted at run time with Convert.ToDateTime, because a
				// string literal cannot be cast to DateTime. Every other type gets a cast to the
				// field's full type name, such as (System.Int32)42.
				switch (fieldInfoObj.DataType.ToString())
				{
					case "System.DateTime":
						values += string.Format("insertValues.Add(\"{0}\",System.Convert.ToDateTime({1}));\r\n",_sourceProcedure.FieldNames[i],fieldVal);
						break;
					default:
						values += string.Format("insertValues.Add(\"{0}\",({2}){1});\r\n",_sourceProcedure.FieldNames[i],fieldVal,fieldInfoObj.DataType.ToString());
						break;
				}
			}
							
			// Build the parameter list
			ArrayList parms = new ArrayList();
			
			foreach (String instanceName in _sourceProcedure.TableNames)
			{
				parms.Add(_sourceProcedure.GetParameterFromTableParameter(instanceName));
			}
			string parmList = String.Join(",", (string[]) parms.ToArray(typeof(string)));

			// Placeholders: {0} table parameters, {1} insertValues lines, {2} the split where
			// clause, {3} the parameter hash and {4} the table-name resolution.
			AddMethodText(method, @"Sage.Data.CRE.Relational.InsertProcedure.txt",
										parmList,
										values,
										BreakupWhereClause(TranslateWhereClause(_sourceProcedure.TableNames, _sourceProcedure.WhereClause)),
										GetParameterHash(),
										ResolveTableNames()
								 );
		}
		//--------------------------------------

		// Update Procedure Add Source Code
		//--------------------------------------
		private void AddUpdateCode(CodeMemberMethod method)
		{
			string		values = ""; 
			// Literals are handled as in AddInsertCode, plus a check for whether the value names
			// another column.
			for (int i=0; i<_sourceProcedure.FieldNames.Count; i++)
			{
				ITSFieldInfo fieldInfoObj = GetVerifiedFieldInfo(_sourceProcedure.FieldNames[i].ToString());

				string fieldVal = _sourceProcedure.FieldValues[i].ToString();
				bool fieldIsField = false;
				if (fieldVal.StartsWith("'"))
				{
					fieldVal = fieldVal.Replace(@"\", @"\\").Replace("\"", "\\\"");
				}
				if (fieldVal.Length > 0)
				{				
					if (fieldVal[0] == '\'')
					{
						fieldVal = fieldVal.Remove(0,1);
						fieldVal = fieldVal.Insert(0,"\"");
					}
					if (fieldVal[fieldVal.Length-1] == '\'')
					{
						fieldVal = fieldVal.Remove(fieldVal.Length-1,1);
						fieldVal = fieldVal.Insert(fieldVal.Length,"\"");
					}
					fieldVal = fieldVal.Replace("''","'");
					
					// The raw, unconverted value is looked up as a field of the procedure's
					// tables. If it is one, as in SET A = B, it is replaced by a string literal
					// holding a marker prefix and the field's XML, with double quotes turned into
					// single quotes, and it is cast to String.
					ITSFieldInfo fieldTest = GetFieldObject(_sourceProcedure.TableNames, _sourceProcedure.FieldValues[i].ToString());
					if (fieldTest != null)
					{
						string xmlFieldInfo = fieldTest.GetXml();
						fieldVal =  string.Format("\"___ITSFieldInfo___{0}\"", xmlFieldInfo.Replace("\"", "'"));
						fieldIsField = true;
					}
				}
				// fieldIsField affects only the default branch; a DateTime column still wraps the
				// value in Convert.ToDateTime.
				switch (fieldInfoObj.DataType.ToString())
				{
					case "System.DateTime":
						values += string.Format("updateValues.Add(\"{0}\",System.Convert.ToDateTime({1}));\r\n",_sourceProcedure.FieldNames[i],fieldVal);
						break;
					default:
						if (fieldIsField) 
						{
							values += string.Format("updateValues.Add(\"{0}\",({2}){1});\r\n", _sourceProcedure.FieldNames[i], fieldVal, typeof(String).ToString());
						}
						else
						{
							values += string.Format("updateValues.Add(\"{0}\",({2}){1});\r\n", _sourceProcedure.FieldNames[i],fieldVal,fieldInfoObj.DataType.ToString());
						}
						break;
				}
			}
							
			// Build the parameter list
			ArrayList parms = new ArrayList();
			
			foreach (String instanceName in _sourceProcedure.TableNames)
			{
				parms.Add(_sourceProcedure.GetParameterFromTableParameter(instanceName));
			}
			string parmList = String.Join(",", (string[]) parms.ToArray(typeof(string)));

			// The placeholders follow the same layout as the insert template, with updateValues
			// lines in {1}.
			AddMethodText(method, @"Sage.Data.CRE.Relational.UpdateProcedure.txt",
										parmList,
										values,
										BreakupWhereClause(TranslateWhereClause(_sourceProcedure.TableNames, _sourceProcedure.WhereClause)),
										GetParameterHash(),
										ResolveTableNames()
								 );
		}
		//--------------------------------------

		// Delete Procedure Add Source Code
		//--------------------------------------
		private void AddDeleteCode(CodeMemberMethod method)
		{
			// Build the parameter list
			ArrayList parms = new ArrayList();
			
			foreach (String instanceName in _sourceProcedure.TableNames)
			{
				parms.Add(_sourceProcedure.GetParameterFromTableParameter(instanceName));
			}
			string parmList = String.Join(",", (string[]) parms.ToArray(typeof(string)));
			
			// Placeholders: {0} table parameters, {1} the where clause, {2} the parameter hash and
			// {3} the table-name resolution.
			AddMethodText(method, @"Sage.Data.CRE.Relational.DeleteProcedure.txt",
										parmList,   //{0}
										BreakupWhereClause(TranslateWhereClause(_sourceProcedure.TableNames, _sourceProcedure.WhereClause)),
										GetParameterHash(),
										ResolveTableNames()		//{3}
								 );
		}
		//--------------------------------------

		private ITSFieldInfo GetVerifiedFieldInfo(string fieldName)
		{
			// Where GetFieldObject returns null, this marks the procedure invalid, logs the field
			// name and throws. GenerateCode's catch then finds Valid already false and adds no
			// second message.
			ITSFieldInfo fieldInfoObj = GetFieldObject(_sourceProcedure.TableNames, fieldName);
			if (fieldInfoObj == null)
			{
				_sourceProcedure.Valid = false;

				_sourceProcedure.ErrorList.Add(String.Format("Unable to locate field {0} in any of the choosen database tables.", fieldName));				

				throw new xSQLCodeGeneratorException("Field not found.");
			}
			return fieldInfoObj;
		}

		/// <summary>
		/// Emits one assignment per table that has a record type; with parameter p and record type
		/// R this is p = dbconnection.GetTableName(p, "R");. Lines are joined with CRLF, and tables
		/// with an empty record type are skipped.
		/// </summary>
		private string ResolveTableNames()
		{
			ArrayList resolveNames = new ArrayList();
			foreach (string table in _sourceProcedure.TableNames)
			{
				// An alias key is replaced by the table it stands for before the record type and
				// the parameter are looked up.
				string templateTable = (_sourceProcedure.TableAliasHash[table] == null ? table : _sourceProcedure.TableAliasHash[table].ToString());
				string instanceName = _sourceProcedure.GetRecordTypeFromTableParameter(templateTable);
				string paramName = StoredProcedure.TranslateParamsForUse(_sourceProcedure.GetParameterFromTableParameter(templateTable));
				if (instanceName.Length > 0)
				{
					resolveNames.Add(string.Format("{0} = dbconnection.GetTableName({0}, \"{1}\");", paramName, instanceName));
				}
			}
			return String.Join("\r\n",(string[]) resolveNames.ToArray(typeof(string)));
		}

		/// <summary>
		/// Emits one line per SQL parameter, using the name as both the key and the generated
		/// method's argument, as in parameterHash.Add("id", id);.
		/// </summary>
		private string GetParameterHash()
		{
			string parmHash = "";
			foreach (SQLParameter parm in _sourceProcedure.Parameters)
			{
				parmHash += string.Format("parameterHash.Add(\"{0}\", {0});\r\n", parm.Name);
			}
			return parmHash;
		}

		/// <summary>
		/// The key is the alias and the value is the parameter name of the aliased table.
		/// </summary>
		private string GetTableAliasHash()
		{
			string parmHash = "";
			foreach (string key in _sourceProcedure.TableAliasHash.Keys)
			{
				parmHash += string.Format("tableAliasHash.Add(\"{0}\", \"{1}\");\r\n", key, _sourceProcedure.GetParameterFromTableParameter(_sourceProcedure.TableAliasHash[key].ToString()));
			}
			return parmHash;
		}

		private string GetFieldAliasHash()
		{
			string parmHash = "";
			foreach (string key in _sourceProcedure.FieldAliasHash.Keys)
			{
				// Each entry is written with the hash's value first and its key second.
				parmHash += string.Format("fieldAliasHash.Add(\"{0}\", \"{1}\");\r\n", (string)_sourceProcedure.FieldAliasHash[key], key);
			}
			return parmHash;
		}


		/// <summary>
		/// The raw SQL is escaped for a C# string literal and cut into 2000-character pieces, each
		/// in its own attribute, in order. For example, 4500 characters give pieces of 2000, 2000
		/// and 500. At least one attribute is always added, even for empty text.
		/// </summary>
		private void AddOriginalQueryAttribute(CodeMemberMethod method)
		{
			string rawSQLString = _sourceProcedure.RawText;
			rawSQLString = rawSQLString.Replace(@"\", @"\\");
			rawSQLString = rawSQLString.Replace("\"", "\\\"");
			while(rawSQLString.Length > 2000)
			{
				string curString = rawSQLString.Substring(0,2000);
				method.CustomAttributes.Add( new CodeAttributeDeclaration("StoredProcedureOriginalQuery", new CodeAttributeArgument[] {
					new CodeAttributeArgument( new CodeSnippetExpression("\"" +  curString + "\"") )} ) );
				rawSQLString = rawSQLString.Substring(2000);
			}
			method.CustomAttributes.Add( new CodeAttributeDeclaration("StoredProcedureOriginalQuery", new CodeAttributeArgument[] {
				new CodeAttributeArgument( new CodeSnippetExpression("\"" +  rawSQLString + "\"") )} ) );

		}
		
		/// <summary>
		/// Reads the embedded template named by streamid and replaces each literal {i} with
		/// replacements[i].ToString(), in index order. Because string.Replace is used rather than
		/// string.Format, other braces in the template stay intact, but text inserted earlier that
		/// contains a later {i} is replaced too. A null element throws.
		/// </summary>
		private void AddMethodText(CodeMemberMethod method, string streamid, params object[] replacements)
		{
			// Load the template and store in Managed String.
			Stream stream = this.GetType().Assembly.GetManifestResourceStream(streamid);
			TextReader reader = new StreamReader(stream);
			string snippet = reader.ReadToEnd();
			if (replacements != null)
			{
				for (int i=0; i < replacements.Length; i++)
				{
					snippet = snippet.Replace("{" + i + "}", replacements[i].ToString());
				}
			}

			// Now create the code snippet expression and add it to the method.
			CodeSnippetStatement snippetExpression = new CodeSnippetStatement(snippet);
			// The whole template becomes one statement emitted verbatim, so errors in it surface
			// only when xSQLCompiler compiles the namespace.
			method.Statements.Add(snippetExpression);
		}
	
		/// <summary>
		/// Returns the code that applies the aggregate to returnvalue, or an empty string when
		/// there is no aggregate or validation fails. Failures are logged and Valid is set to false
		/// without throwing, so generation still completes.
		/// </summary>
		private string GetAggregateFunction(ArrayList tableNames, StringCollection selectFields, ref bool strictCount)
		{
			strictCount = false;
			string rtnSnip = "";
			if (_sourceProcedure.Aggregate != StoredProcedure.AggregateFunction.NONE)
			{
				switch (_sourceProcedure.Aggregate)
				{
					case StoredProcedure.AggregateFunction.AVG:
					case StoredProcedure.AggregateFunction.MAX:
					case StoredProcedure.AggregateFunction.MIN:
					case StoredProcedure.AggregateFunction.SUM:
						// AVG, MAX, MIN and SUM act on the first select field only.
						if (selectFields.Count == 0)
						{
							_sourceProcedure.Valid = false;
							_sourceProcedure.ErrorList.Add(string.Format("{0} requires a field over which it may perform its function.",_sourceProcedure.Aggregate.ToString()));
							break;
						}
						// Verify the type of this field.

						// Is the field listed a valid field?
						string fieldName = selectFields[0];
						ITSFieldInfo fieldInfo = GetFieldObject(tableNames, fieldName);
						if (fieldInfo == null)
						{
							_sourceProcedure.Valid = false;
							_sourceProcedure.ErrorList.Add(string.Format("{0} requires a field over which it may perform its function. {1} is not a valid field.", _sourceProcedure.Aggregate.ToString(), fieldName));
							break;
						}
						
						// Is the field a valid type
						bool sumOrAvg = ((_sourceProcedure.Aggregate == StoredProcedure.AggregateFunction.SUM) ||
							(_sourceProcedure.Aggregate == StoredProcedure.AggregateFunction.AVG));
						// SUM and AVG also require one of these six numeric types, so Int64,
						// Decimal and others are rejected; MAX and MIN accept any type.
						if (sumOrAvg && !(fieldInfo.DataType == typeof(System.Double) ||
										 fieldInfo.DataType == typeof(System.Int32) ||
 										 fieldInfo.DataType == typeof(System.Int16) ||
										 fieldInfo.DataType == typeof(System.UInt16) ||
										 fieldInfo.DataType == typeof(System.UInt32) ||
										 fieldInfo.DataType == typeof(System.Single)))
						{
							_sourceProcedure.Valid = false;
							_sourceProcedure.ErrorList.Add(string.Format("{0} is not a valid type. {1} cannot be used with {2}.",fieldInfo.DataType,fieldName,_sourceProcedure.Aggregate.ToString()));
							break;
						}
						
						// For SUM this gives Aggregates.SUM(returnvalue,
						// (string)selectFields[0]);.
						rtnSnip = String.Format(
							 "Aggregates.{0}(returnvalue, (string)selectFields[0]);",
							 _sourceProcedure.Aggregate.ToString());
						break;

					case StoredProcedure.AggregateFunction.COUNT:
						// Always return count in a string.
						rtnSnip = "Aggregates.COUNT(returnvalue);";
						// COUNT needs no field. With no where clause, strictCount is set so that
						// the template receives true for {7}.
						if (_sourceProcedure.WhereClause.Length == 0)
						{
							strictCount = true;
						}
						break;
				}
			}
			return rtnSnip;
		}

		// Perhaps, move these table validators to the databridge...
		//-----------------------------------------------
		private bool ValidTableName(string table)
		{
			// When the SYSTEM_DCT_FILE_DEFS table exists, a name the bridge rejects is still
			// accepted if exactly one row from sp_getDataTableNames matches it. Single quotes are
			// doubled to keep the Select filter well-formed, and any exception yields false.
			bool rtn = false;
			
			try
			{
				bool SpHasBeenRun = _dbConnection.ValidTableName("SYSTEM_DCT_FILE_DEFS");
				if(SpHasBeenRun)
				{
					rtn = _dbConnection.ValidTableName(table);
					if(!rtn)
					{
						//It could be a Dictionary Table that has SP run on it
						int recordsAffected=0;
						DataSet dbAdditional = SystemStoredProcedures.sp_getDataTableNames( _dbConnection, out recordsAffected );

						DataRow[] dbTableRows = dbAdditional.Tables[0].Select(string.Format("TableNames='{0}'", table.Replace("'", "''")));						
						rtn = (dbTableRows.Length == 1);
					}
				}
				else
				{
					rtn = _dbConnection.ValidTableName(table);
				}
			}
			catch
			{
				rtn = false;
			}

			return rtn;
		}

		/// <summary>
		/// Tries each table in order and returns the first match. Because field is passed by ref,
		/// once a Table. prefix is stripped for a matching table, the later tables see the
		/// shortened name.
		/// </summary>
		private ITSFieldInfo GetFieldObject(ArrayList tables, string field)
		{
			ITSFieldInfo rtn = null;
			string t = "";
			foreach (string templateTableName in tables)
			{
				t = "";
				if (GetFieldAndTable(templateTableName, ref field, out t))
				{
					rtn = GetFieldObject(t, field);
					if (rtn != null)
					{
						break;
					}
				}
			}
			return rtn;
		}

		/// <summary>
		/// When the dictionary table exists and the bridge finds nothing, a TSFieldInfo is built
		/// from the first row of sp_getFieldSchemaData. If no row comes back, the index throws and
		/// the catch returns null, as it does for any other error.
		/// </summary>
		private ITSFieldInfo GetFieldObject(string table, string field)
		{
			ITSFieldInfo rtn = null;
			
			try
			{
				bool SpHasBeenRun = _dbConnection.ValidTableName("SYSTEM_DCT_FILE_DEFS");
				if(SpHasBeenRun)
				{
					rtn = _dbConnection.GetFieldObject(table, field);
					if(rtn == null)
					{
						//It could be a Dictionary Field that has SP run on it
						//Just have to do some different processing to get what we need
						int recordsAffected=0;
						DataSet dbAdditional = SystemStoredProcedures.sp_getFieldSchemaData( table, "SYSTEM", field, _dbConnection, out recordsAffected );

						DataRow dbFieldDefs = dbAdditional.Tables[0].Rows[0];

						TSFieldInfo fieldInfo = new TSFieldInfo();  
						fieldInfo.DataType = (System.Type) dbFieldDefs[ "DataType" ];
						fieldInfo.Description = (string)dbFieldDefs[ "ColumnDescription" ];
						fieldInfo.FieldNumber = (int)dbFieldDefs[ "FieldId" ];
						fieldInfo.Name = (string)dbFieldDefs[ "ColumnName" ];

						rtn = fieldInfo;
					}
				}
				else
				{
					rtn = _dbConnection.GetFieldObject(table, @field);
				}
			}
			catch
			{
				rtn = null;
			}

			return rtn;
		}

		private bool GetFieldAndTable(string table, ref string field, out string templateTable)
		{
			// Get the actual table name
			templateTable = _sourceProcedure.GetTemplateFromTableParameter(table);			
			
			//Verify that this is a compound field name... can't call GETFieldObject with "table.fieldname"
			bool compoundFieldName = field.IndexOf(".") != -1;
			
			//verify that compound field consists of this table...
			bool compoundTableMatches = field.IndexOf(string.Format("{0}.", table)) != -1;
			// Returns true when the field is unqualified or is qualified with this table's name. A
			// match strips the prefix, so table T and field T.Amount leave Amount.
			if (compoundTableMatches)
			{
				field = field.Remove(0, table.Length + 1);
			}
			templateTable = GetFullTableParameter(templateTable);

			return (compoundFieldName && compoundTableMatches) || !compoundFieldName;

		}

		/// <summary>
		/// Rewrites the first table prefix found, so T.Amount becomes p.Amount when T's parameter
		/// is p; a field with no match is returned unchanged.
		/// </summary>
		private string GetParameterizedField(ArrayList tableNames, string field)
		{
			string paramField = field;
			foreach (String table in tableNames)
			{
				// Get the actual table name
				string paramInstance = _sourceProcedure.GetParameterFromTableParameter(table);			
							
				bool compoundTableMatches = field.IndexOf(string.Format("{0}.", table)) != -1;
				if (compoundTableMatches)
				{
					paramField = string.Format("{0}.{1}", paramInstance, field.Remove(0,table.Length + 1));	
					break;
				}
			}
			return paramField;
		}

		/// <summary>
		/// Maps an alias to the table text it stands for; a name with no alias entry is returned as
		/// given.
		/// </summary>
		private string GetFullTableParameter(string table)
		{
			if (_sourceProcedure.TableAliasHash[table] != null)
			{
				return _sourceProcedure.TableAliasHash[table].ToString();
			}
			return table;
		}

		/// <summary>
		/// Each table name is replaced everywhere by its parameter name, as a plain substring
		/// replacement in TableNames order, and FilterBuilder then substitutes the field aliases.
		/// </summary>
		private string TranslateWhereClause(ArrayList tableNames, string whereClause)
		{
			string rtn = whereClause;
			foreach (String table in tableNames)
			{
				string paramInstance = _sourceProcedure.GetParameterFromTableParameter(table);						
				rtn = rtn.Replace(table, paramInstance);
			}
			rtn = FilterBuilder.ReplaceFieldAliases(rtn, _sourceProcedure.FieldAliasHash);
			return rtn;
		}


		/// <summary>
		/// Turns the clause into a C# string expression. Text longer than 1980 characters is cut
		/// into 990-character literals joined with +, so 2500 characters give 990 and then 1510,
		/// and the loop stops because 1510 is no more than 1980.
		/// </summary>
		private string BreakupWhereClause(string whereClause)
		{
			string rtn = "";
			string toSplit = whereClause;
			int testLen = toSplit.Length;
			while(testLen> 1980)
			{
				string curSubstring = toSplit.Substring(0,990);
				if (curSubstring.Length != 0)
				{
                    rtn += string.Format("\"{0}\"+\r\n", curSubstring);
				}
				toSplit = toSplit.Substring(990);
				testLen = toSplit.Length;
			}
			if(toSplit.Length != 0)
			{
				rtn += string.Format("\"{0}\"", toSplit);
			}
			// These checks keep the result quoted even for empty input: an empty clause first gets
			// a lone quote, and the Length == 1 check then adds the closing one, giving "".
			if (!rtn.StartsWith("\""))
			{
				rtn = "\"" + rtn;
			}
			if (!rtn.EndsWith("\"") || rtn.Length == 1)
			{
				rtn = rtn + "\"";
			}

			return rtn;
		}
	}
}
