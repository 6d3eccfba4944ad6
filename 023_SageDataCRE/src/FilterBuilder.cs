using System;
using System.Data;
using System.Collections;
using System.Collections.Specialized;
using System.Text.RegularExpressions;
using Sage.Data.CRE.Transactional;

namespace Sage.Data.CRE
{
	internal partial class FilterBuilder
	{
		/// <summary>
		/// Alternatives are tried in order: NOT LIKE before LIKE so "x NOT LIKE y" is not read as
		/// field "x NOT" with LIKE, then any run of '&lt;', '&gt;' and '='. The operator group
		/// accepts runs like "=&gt;" or "&lt;&lt;" that BuildFilters leaves without a compare
		/// operator.
		/// </summary>
		private static Regex _extractInformation = new Regex(@"(?i)[ ]*(?'fieldname'.+?)[ ]+(?'operation'NOT LIKE)[ ]+(?'leftquote'[""']?)(?'fieldvalue'.*?)(?'rightquote'[""']?)[ ]*\z|[ ]*(?'fieldname'.+?)[ ]+(?'operation'LIKE)[ ]+(?'leftquote'[""']?)(?'fieldvalue'.*?)(?'rightquote'[""']?)[ ]*\z|[ ]*(?'fieldname'.+?)[ ]*(?'operation'[<>=]+)[ ]*(?'leftquote'[""']?)(?'fieldvalue'.*?)(?'rightquote'[""']?)[ ]*\z");
		private static string FIELDNAME = "fieldname";
		private static string OPERATION = "operation";
		private static string FIELDVALUE = "fieldvalue";
		private static string LEFTQUOTE = "leftquote";
		private static string RIGHTQUOTE = "rightquote";

		public enum PushDownOverride
		{
			NOOVERRIDE = 0,
			PUSHDOWN_OFF = 1,
			PUSHDOWN_ON = 2
		}
		
		public static ArrayList AdjustFilters(IDataCursor cursor, ArrayList Tokens, Hashtable parameterHash, ref Hashtable primaryKeys, ref ArrayList localFilters, ref Hashtable values)
		{
			
			// first: retrieve the index fieldnames
			ArrayList fieldsInIndex = new ArrayList(cursor.IndexSchema.GetIndexFieldNames(cursor.Index));

			ArrayList newFilters = new ArrayList();
			// go through all tokens
			foreach( IToken token in Tokens ) 
			{
				// if this token is an element token...
				if( token is ElementToken ) 
				{
					Match m = _extractInformation.Match(token.Text);
					if( m.Success ) 
					{
						string fieldName = m.Groups[FIELDNAME].Value;
						string fieldValue = m.Groups[FIELDVALUE].Value;
						string Operation = m.Groups[OPERATION].Value.ToUpper();
						
						if( Operation != "=" ) 
						{
							throw new DataException("Unable to perform this type of filtering, operations must be '=' only.");
						} 
						else 
						{
							// Unlike KeyedQuery this lookup is case-sensitive, so the filter must
							// spell index fields exactly as the index schema does.
							if( fieldsInIndex.Contains(fieldName) ) 
							{
								// Hashtable.Add throws if the same key field appears twice in the
								// filter.
								primaryKeys.Add(fieldName, GetValue(fieldValue, parameterHash));
								
								// create a new element token and add it to the list.  This will be the primary key
								ElementToken et = (ElementToken) token.Copy();
							
								newFilters.Add(et);

								newFilters.Add(new AndToken());
							} 
							else if( values != null && values[fieldName] != null && GetValue(fieldValue, parameterHash).ToString() == GetValue(values[fieldName], parameterHash).ToString() ) 
							{
								values.Remove(fieldName);
							} 
							else if( ((values != null) && (values[fieldName] != null)) || (values == null) ) 
							{
								ElementToken nt = new ElementToken();
								nt.Text = fieldName + Operation + fieldValue;
								
								localFilters.Add(nt);
								localFilters.Add(new AndToken());

							}
						}
					}
				}
				else if( token is OrToken ) 
				{
					throw new DataException("OR present: Unable to process filters for this query.");
				}
			}

			// when finished, remove trailing 'and' tokens
			if( newFilters.Count >= 2 ) 
			{
				newFilters.RemoveAt(newFilters.Count-1);
			}

			if( localFilters.Count >= 2 ) 
			{
				localFilters.RemoveAt(localFilters.Count-1);
			}

			// issue warning if no primary key exists...
			if( newFilters.Count == 0 && fieldsInIndex.Count != 0 ) 
			{
				throw new DataException("Unable to perform filtering, primary key information is missing");
			}
			
			return newFilters;
		}
		
		public static bool MeetsFilterCriteria(IDataCursor cursor, ArrayList filters, Hashtable parameterHash, ref Hashtable currentValues)
		{
			bool returnValue = true;

			foreach( IToken token in filters ) 
			{
				// if this token is an element token...
				if( token is ElementToken ) 
				{
					Match m = _extractInformation.Match(token.Text);
					if( m.Success ) 
					{
						string fieldName = m.Groups[FIELDNAME].Value;
						string fieldValue = m.Groups[FIELDVALUE].Value;
						string Operation = m.Groups[OPERATION].Value.ToUpper();

						object currentValue = cursor.RecordBuffer[fieldName];
					
						// Both sides are converted to the stored value's runtime type before
						// Equals, so "5" matches a stored Int32 5. A null stored value throws
						// here.
						if( !Convert.ChangeType(currentValue,currentValue.GetType()).Equals(Convert.ChangeType(GetValue(fieldValue, parameterHash), currentValue.GetType())) ) 
						{
							returnValue = false;
						}
						
						// let any interested parties know what current values was found at the time
						currentValues.Add(fieldName, currentValue);
					}
				}
			}

			return returnValue;
		}
		
		public static bool KeyedQuery(IDataCursor cursor, ArrayList tokens, Hashtable values) 
		{

			// first: retrieve the index fieldnames
			ArrayList fieldsInIndex = new ArrayList(cursor.IndexSchema.GetIndexFieldNames(cursor.Index));

			
			// go through all tokens
			foreach( IToken token in tokens ) 
			{
				// if this token is an element token...
				if( token is ElementToken ) 
				{
					Match m = _extractInformation.Match(token.Text);
					if( m.Success ) 
					{
						string fieldName = m.Groups[FIELDNAME].Value;

						// Index names are compared in upper case, so this assumes
						// GetIndexFieldNames returns upper-case names. The values lookup below
						// uses the name as written.
						if( fieldsInIndex.Contains(fieldName.ToUpper()) ) 
						{	
							// A supplied value for a key field means the key itself changes, so
							// the query is not treated as a plain keyed lookup.
							if( values != null && values[fieldName] != null ) 
							{
								return false;
							}
							
							// remove this value from fieldsInIndex
							fieldsInIndex.Remove(fieldName.ToUpper());
						}
					}
				} 
				else if( token is OrToken ) 
				{
					return false;
				}
			}
			
			// not keyed if any index field was left unmatched...
			if( fieldsInIndex.Count != 0 ) 
			{
				return false;
			}
			else
			{
				return true;
			}
		}
		
		public static string ReplaceFieldAliases(string filters, Hashtable fieldAliasHash) 
		{
			string returnString = "";

			ParenRemover preader = new ParenRemover();
				
			ArrayList arr = new ArrayList();
			ArrayList ffilters = preader.Process(filters);
			for( int i = 0; i < ffilters.Count; i++ ) 
			{
				IToken token = (IToken) ffilters[i];
				if( token is ElementToken ) 
				{
					Match m = _extractInformation.Match(token.Text);
					if( m.Success ) 
					{
						// unpack matches...
						string fieldName = m.Groups[FIELDNAME].Value;
						string fieldValue = m.Groups[FIELDVALUE].Value;
						string Operation = m.Groups[OPERATION].Value.ToUpper();
						string leftQuote = m.Groups[LEFTQUOTE].Value;
						string rightQuote = m.Groups[RIGHTQUOTE].Value;

						string fieldnameTablePart = "";
						string newFieldName = "";

						GetOriginalFieldName(fieldName, ref fieldnameTablePart, ref newFieldName, fieldAliasHash);

						string newValue = fieldValue;
						string fieldvalueTablePart = "";

						// had to wrap this in a check for leftquote length to resolve a problem with comparing one side or one field to another in a filter
						if( leftQuote.Length == 0 && rightQuote.Length == 0 ) 
						{
							GetOriginalFieldName(fieldValue, ref fieldvalueTablePart, ref newValue, fieldAliasHash);
						}
						
						// finally...
						token.Text = String.Format("{0}{1} {2} {5}{3}{4}{6}", fieldnameTablePart, newFieldName, Operation, fieldvalueTablePart, newValue, leftQuote, rightQuote);
					}
				}
				arr.Add(token.Text);
			}
			// Tokens are joined by spaces and the symbolic connectors "||" and "&&" are spelled
			// out as OR and AND.
			returnString = String.Join(" ", (string[]) arr.ToArray(typeof(string))).Replace("||", "OR").Replace("&&", "AND");

			return returnString;
		}
		
		public static ArrayList BuildFilters(ArrayList Tokens, IDataFieldSchema fieldSchema, Hashtable parameterHash, ref ArrayList rlsSettings, ref DictionaryEntry rnfPair, ref PushDownOverride pushDownOverride) 
		{
			// initialize pushdown override value
			pushDownOverride = PushDownOverride.NOOVERRIDE;

			ArrayList returnList = new ArrayList();

			// use a for loop so the next token can be examined below
			for( int i = 0; i < Tokens.Count; i++ ) 
			{
				IToken token = (IToken) Tokens[i];
				if( token is ElementToken ) 
				{
					Match m = _extractInformation.Match(token.Text);

					if( m.Success ) 
					{
						string fieldName = m.Groups[FIELDNAME].Value;

						string fieldValue = m.Groups[FIELDVALUE].Value;
						
						string operation = m.Groups[OPERATION].Value.ToUpper();

						// examine token to see if it is a special RLS type token
						if( !CheckRLS(fieldName, operation, fieldValue, parameterHash, ref rlsSettings) && 
							!CheckRNF(fieldName, operation, fieldValue, parameterHash, ref rnfPair) &&
							!CheckPDO(fieldName, operation, fieldValue, ref pushDownOverride) ) 
						{
						
							try  
							{
								ValueFilter newFilter = new ValueFilter();

								// lookup fieldname to get field number
								newFilter._fieldNumber = fieldSchema.GetFieldNum(fieldName);

								// set connector value by examining next token
								if( i + 1 < Tokens.Count - 1 ) 
								{
									if( Tokens[i+1] is AndToken )
									{
										newFilter._connector = FilterConnector.AND;
									} 
									else if( Tokens[i+1] is OrToken ) 
									{
										newFilter._connector = FilterConnector.OR;
									} 
									else 
									{
										newFilter._connector = FilterConnector.NONE;
									}
								} 

								operation = operation.ToUpper();
								switch(operation) 
								{
									case(">"):
										newFilter._compareOperator = FilterCompareOperator.GTHAN;
										break;

									case("<"):
										newFilter._compareOperator = FilterCompareOperator.LTHAN;
										break;

									case("="):
									case("=="):
										newFilter._compareOperator = FilterCompareOperator.EQUAL;
										break;

									case("<>"):
										newFilter._compareOperator = FilterCompareOperator.NEQUAL;
										break;

									case("<="):
										newFilter._compareOperator = FilterCompareOperator.LTHANEQUAL;
										break;
											
									case(">="):
										newFilter._compareOperator = FilterCompareOperator.GTHANEQUAL;
										break;
												
									case("LIKE"):
										newFilter._compareOperator = FilterCompareOperator.LIKE;
										break;
												
									case("NOT LIKE"):
										newFilter._compareOperator = FilterCompareOperator.NOTLIKE;
										break;
											
									default:
										break;
								}

								// some post fix processing here...
								// replace '' with ' such that the user can enter these
								fieldValue = fieldValue.Replace("''", "'");

								// set field value by comparing datatype of fieldSchema
								SetFieldValue(newFilter, fieldValue, parameterHash, fieldSchema);

								returnList.Add(newFilter);
							} 
							catch( Exception e ) 
							{
								throw new FilterBuilderException(String.Format("Invalid expression: {0}.  Field name:{1} is unknown.", token.Text, fieldName), e);
							}
						}
					} 
					else 
					{
						throw new FilterBuilderException(String.Format("Invalid expression: {0}", token.Text));
					}
				}
			}
			
			// take set the last token connector to 'none' if one was found
			if( returnList.Count > 0 ) 
			{
				((ValueFilter) returnList[returnList.Count-1])._connector = FilterConnector.NONE;
			}
			
			return returnList;
		}

		public static bool CanPushDown(ArrayList filters) 
		{
			// PushDown rules:
			// 1. There have to be filters to push down
			// 2. There can only be 100 token processed for different reasons (data server restriction)
			// 3. Only = and <> are processed for pushdown.  
			// 4. Each filter in a join link needs to use the same connector or NONE (as in the last filter).  Different connectors are not OK.
			// 6. Cannot current pushdown a filter with another fieldnumber as a value.
			
			// rule 1...
			if( filters.Count == 0 || filters.Count > 100 ) 
			{ 
				return false;
			}
			
			bool returnValue = true;
			int countAndConnectors = 0;
			int countOrConnectors = 0;

			// check every condition of the entire filter..
			for( int i = 0; i < filters.Count; i++ ) 
			{
				ValueFilter vf = (ValueFilter) filters[i];
				
				if( vf._connector == FilterConnector.AND ) 
				{
					countAndConnectors += 1;
				} else if( vf._connector == FilterConnector.OR ) 
				{
					countOrConnectors += 1;
				}
				
				// these operators are not supported... 
				if( vf._compareOperator == FilterCompareOperator.GTHANEQUAL || vf._compareOperator == FilterCompareOperator.LIKE ||
					vf._compareOperator == FilterCompareOperator.NOTLIKE || vf._compareOperator == FilterCompareOperator.GTHAN ||
					vf._compareOperator == FilterCompareOperator.LTHAN || vf._compareOperator == FilterCompareOperator.LTHANEQUAL ) 
				{
					returnValue = false;
					break;
				}

				// rule 6...
				if( vf._valueIsFieldNumber == true ) 
				{
					returnValue = false;
					break;
				}
			}
			
			// finally...
			if( returnValue == true ) 
			{
				// Pushdown needs a single connector kind across all filters: all AND, all OR, or
				// one filter with NONE only. Any mix of AND and OR yields false.
				returnValue = ((countAndConnectors > 0 && countOrConnectors == 0) || (countAndConnectors == 0 && countOrConnectors > 0) || (countAndConnectors == 0 && countOrConnectors == 0));
			}
			return returnValue;
		}
		
		public static StringCollection GetFieldNamesFromFilters(ArrayList filters, IDataFieldSchema schema) 
		{
			StringCollection returnList = new StringCollection();
			
			foreach( ValueFilter vf in filters ) 
			{
				returnList.Add(schema.GetFieldName(vf._fieldNumber));
				if( vf._valueIsFieldNumber == true ) 
				{
					returnList.Add(schema.GetFieldName((int) vf._value));
				}
			}
			return returnList;
		}
		
		public static object GetValue(object fieldvalue, Hashtable parameterHash) 
		{
			object returnValue = null;
			if( parameterHash != null ) 
			{
				// A value that names a parameter is replaced by that parameter; otherwise the text
				// itself is the value, so a parameter whose value is null cannot be told apart
				// from a missing one.
				returnValue = parameterHash[fieldvalue];
			}
			if( returnValue == null ) 
			{
				returnValue = fieldvalue;
			}
			
			return returnValue;
		}

		private static void GetOriginalFieldName(string fieldName, ref string tablePart, ref string newFieldName, Hashtable fieldAliasHash) 
		{
			newFieldName = fieldName;
			tablePart = "";
			// Only the first two dot parts are used, e.g. "T.F.X" gives table "T." and field "F".
			string[] parts = newFieldName.Split('.');
			if( parts.Length > 1 ) 
			{
				newFieldName = parts[1];
				tablePart = String.Format("{0}.", parts[0]);
			}
			
			foreach( object keyValue in fieldAliasHash.Keys ) 
			{
				string originalValue = fieldAliasHash[keyValue].ToString();
				string[] originalParts = originalValue.Split('.');
				
				if( originalParts.Length > 1 ) 
				{
					originalValue = originalParts[1];
				}
				
				// Alias keys match case-insensitively, and the table part of the target is
				// dropped, so the caller's own table prefix is kept.
				if( String.Compare(keyValue.ToString(), newFieldName, true) == 0 ) 
				{
					newFieldName = originalValue;
					break;
				}
			}
		}
		
		private static bool CheckRLS(string fieldName, string operation, string fieldValue, Hashtable parameterHash, ref ArrayList rlsSettings) 
		{
			bool returnValue = false;
			if( fieldName == "_RLS_" && operation == "=" ) 
			{
				ArrayList newSettings = new ArrayList();

				// split out the fieldValue to get the values we will need for AUTHIDS...
				string[] values = fieldValue.Split(new char[] {','});
				foreach( string value in values ) 
				{
					string tempValue = value.Trim();
					
					// convert this value to an integer
					try 
					{
						// Each comma-separated item may be a parameter name or a literal; all must
						// convert to Int32 or the whole setting fails and rlsSettings stays
						// unchanged.
						int authid = (int) Convert.ChangeType(GetValue(tempValue, parameterHash), typeof(Int32));
						newSettings.Add(authid);
					} 
					catch( Exception e ) 
					{
						throw new FilterBuilderException(String.Format("Unable to convert argument to integer: {0}. Syntax is _RLS_=(authid, authid, etc). Error: {1}", value, e.Message));
					}
				}
				
				// if we get to here, we don't have any issues.
				rlsSettings = newSettings;
				returnValue = true;
			}
			return returnValue;
		}


		private static bool CheckPDO(string fieldName, string operation, string fieldValue, ref PushDownOverride pushDownOverride) 
		{
			bool returnValue = false;
			if( fieldName == "_PUSHDOWN_" && operation == "=" ) 
			{
				string pdValue = fieldValue.Trim();

				// Any integer is cast without a range check; 0, 1 and 2 are the defined override
				// values.
				pushDownOverride = (PushDownOverride) Convert.ToInt32(pdValue);
				returnValue = true;
			}
			return returnValue;
		}
		
		private static void SetFieldValue(ValueFilter filter, string fieldValue, Hashtable parameterHash, IDataFieldSchema fieldSchema) 
		{
			if( fieldSchema.IsValidFieldName(fieldValue) ) 
			{
				filter._valueIsFieldNumber = true;
				filter._value = fieldSchema.GetFieldNum(fieldValue);
			} 

			// _value is only set from the literal when it still holds nothing, so it relies on a
			// new ValueFilter starting with _value null; a value that names a field wins over the
			// parameter lookup.
			if( filter._valueIsFieldNumber == false && filter._value == null ) 
			{
				// The converted value takes the type of the filtered field, e.g. "5" for an Int32
				// field becomes 5; a failed conversion surfaces as the "Field name is unknown"
				// error in BuildFilters.
				filter._value = Convert.ChangeType(GetValue(fieldValue, parameterHash), fieldSchema.GetFieldType(filter._fieldNumber));
			}
		}
		
		public static string ModifyFiltersForTable(string table, ArrayList allTables, ArrayList tokens, ref StringCollection fieldsForTable) 
		{
			string returnValue = "";
			
			// Join variant of the shared pattern: LIKE and NOT LIKE match the quotes outside any
			// group, so LEFTQUOTE and RIGHTQUOTE stay empty and only '='-style operators keep
			// their quotes when the value is rebuilt below.
			Regex _extractInformation = new Regex(@"(?i)[ ]*(?'fieldname'.+?)[ ]+(?'operation'NOT LIKE)[ ]+[""']?(?'fieldvalue'.*?)[""']?[ ]*\z|[ ]*(?'fieldname'.+?)[ ]+(?'operation'LIKE)[ ]+[""']?(?'fieldvalue'.*?)[""']?[ ]*\z|[ ]*(?'fieldname'.+?)[ ]*(?'operation'[<>=]+)[ ]*(?'leftquote'[""']?)(?'fieldvalue'.*?)(?'rightquote'[""']?)[ ]*\z");

			ArrayList removeTokens = new ArrayList();

			for( int i = 0; i < tokens.Count; i++ )
			{
				IToken token = (IToken) tokens[i];
				if( token is ElementToken ) 
				{
					Match m = _extractInformation.Match(token.Text);
					// No Success check here: a failed match gives empty groups, so the token gets
					// no field and is removed below.
					string fieldName = m.Groups[FIELDNAME].Value;
					string fieldValue = m.Groups[FIELDVALUE].Value;
						
					string operation = m.Groups[OPERATION].Value.ToUpper();
					
					fieldValue = m.Groups[LEFTQUOTE].Value + fieldValue + m.Groups[RIGHTQUOTE].Value;

					string fromTableFN = "";
					string fromTableFV = "";
					
					string newValueFN = fieldName;
					
					string newValueFV = fieldValue;

					bool fieldFound = FromForeignTable(fieldName, allTables, ref fromTableFN, ref newValueFN);
					bool valueFieldFound = FromForeignTable(fieldValue, allTables, ref fromTableFV, ref newValueFV);
					// A field of this table used as the compared value is recorded too, so the
					// table subset reads it.
					if( valueFieldFound == true && fromTableFV == table && !fieldsForTable.Contains(newValueFV) ) 
					{
						fieldsForTable.Add(newValueFV);
					}

					// if the field is found in this loop, we need to process it, by modifying the token list so
					// that we can create a filter subset....
					if( fieldFound == true && fromTableFN == table ) 
					{
						if( !fieldsForTable.Contains(newValueFN) ) 
						{
							fieldsForTable.Add(newValueFN);
						}

						// determine whether we want to add the token or remove it...
						if( (valueFieldFound == true && fromTableFV == table ) || valueFieldFound == false ) 
						{
							token.Text = String.Format("{0} {1} {2}", newValueFN, operation, newValueFV);
						} 
						else
						{
							// need to remove this token...
							removeTokens.Add(i);
						}
					} 
					else 
					{
						removeTokens.Add(i);
					}
				} else if( token is OrToken ) 
				{
					throw new DataBridgeBaseException("OR keyword invalid in this context.  The OR keyword is not allowed within a join operation.");
				}
			}

			
			// rip through all the tokens and create a new string.  don't remove tokens as you go. 
			ArrayList arr = new ArrayList();
			for( int i = 0; i < tokens.Count; i++ ) 
			{
				if( removeTokens.Contains(i) ) 
				{
					// Skips the removed element and the token after it, normally its AND
					// connector, so no AND is left dangling; a removed element that is last simply
					// ends the loop.
					i += 1;
				}
				else if( tokens[i] is OpenParenToken || tokens[i] is CloseParenToken ) 
				{
					// do nothing
				}
				else
				{
					arr.Add(((IToken) tokens[i]).Text);
				}
			}
			
			returnValue = String.Join(" ", (string[]) arr.ToArray(typeof(string)));
			
			returnValue = returnValue.Replace("&&", "AND");

			// remove leading and trailing ANDs
			if( returnValue.EndsWith(" AND ") ) 
			{
				returnValue = returnValue.Remove(returnValue.Length-" AND ".Length, " AND ".Length);
			}
			
			if( returnValue.StartsWith(" AND ") ) 
			{
				returnValue = returnValue.Remove(0, " AND ".Length);
			}

			return returnValue;
		}
		
		public static bool FromForeignTable(string fieldvalue, ArrayList foreignTables, ref string fromTable, ref string newValue) 
		{
			bool returnValue = false;
			foreach( string foreignTable in foreignTables ) 
			{
				// The prefix before the first dot must equal the table name exactly, case
				// included; newValue is the rest after it, e.g. "ORD.ID" gives "ID".
				if( fieldvalue.Length > foreignTable.Length && fieldvalue.IndexOf(".") != -1 && (fieldvalue.Substring(0, fieldvalue.IndexOf(".")) == foreignTable) ) 
				{
					returnValue = true;
					newValue = fieldvalue.Substring(foreignTable.Length+1);
					fromTable = foreignTable;
					break;
				}
			}
			return returnValue;
		}

		public static string ExtractJoinCriteria(string primarytable, ArrayList allTables, Hashtable parameterHash, ArrayList tokens, ref StringCollection fieldsFromTable1) 
		{
			string returnValue = "";
			
			// Here the operator alternative comes first, so a token that also fits LIKE is split
			// at the first run of '<', '>' or '=' if one exists.
			Regex _extractInformation = new Regex(@"(?i)[ ]*(?'fieldname'.+?)[ ]*(?'operation'[<>=]+)[ ]*(?'leftquote'[""']?)(?'fieldvalue'.*?)(?'rightquote'[""']?)[ ]*\z|[ ]*(?'fieldname'.+?)[ ]+(?'operation'NOT LIKE)[ ]+[""']?(?'fieldvalue'.*?)[""']?[ ]*\z|[ ]*(?'fieldname'.+?)[ ]+(?'operation'LIKE)[ ]+[""']?(?'fieldvalue'.*?)[""']?[ ]*\z");

			ArrayList arr = new ArrayList();
			for( int i = 0; i < tokens.Count; i++ ) 
			{
				IToken token = (IToken) tokens[i];
				if( token is ElementToken ) 
				{
					Match m = _extractInformation.Match(token.Text);
					string fieldName = m.Groups[FIELDNAME].Value;
					string fieldValue = m.Groups[FIELDVALUE].Value;
		
					string operation = m.Groups[OPERATION].Value.ToUpper();

					// replace table parameters... table parameters will be specified if the same table is joined twice, 
					// therefore a table alias needs to be specified in the JoinInfo link as the parameter name
					fieldName = ReplaceTableParameter(fieldName, parameterHash);

					fieldValue = ReplaceTableParameter(fieldValue, parameterHash);
						
					fieldValue = m.Groups[LEFTQUOTE].Value + fieldValue + m.Groups[RIGHTQUOTE].Value;

					string newValue1 = "";
					string fromTable1 = "";
					string newValue2 = "";
					string fromTable2 = "";
					
					bool fieldFound1 = FromForeignTable(fieldName, allTables, ref fromTable1, ref newValue1);
					bool fieldFound2 = FromForeignTable(fieldValue, allTables, ref fromTable2, ref newValue2);

					if( fieldFound1 == true ) 
					{
						// Only comparisons between fields of two different known tables count as
						// join links; comparisons with literals are left out.
						if( fieldFound2 == true && fromTable1 != fromTable2 ) 
						{
							if( fromTable1 == primarytable ) 
							{
								fieldsFromTable1.Add(newValue1);
							}
							
							if( fromTable2 == primarytable ) 
							{
								fieldsFromTable1.Add(newValue2);
							}
							
							arr.Add(String.Format("{0}{1}{2}", fieldName, operation, fieldValue));
						}
					}
				}
			}
			AndToken at = new AndToken();
			returnValue = String.Join(at.Text, (string[]) arr.ToArray(typeof(string)));
			return returnValue;
		}

		public static string ReplaceTableParameter(string fieldname, Hashtable parameterHash) 
		{
			string[] splitName = fieldname.Split('.');
			if( splitName.Length < 2 || parameterHash == null || parameterHash[splitName[0]] == null )
			{
				return fieldname;
			}
			
			// Only the first two parts are kept, so the table alias from the parameter replaces
			// the table name.
			return String.Format("{0}.{1}", parameterHash[splitName[0]].ToString(), splitName[1]);
		}
		
		public static bool DetermineIndexEligability(ArrayList filters, IDataIndexSchema schema, int Index, ref int currentRecommendation) 
		{
			bool returnValue = true;
			
			// first, for an index to be eligable, all filter connectors must be AND connectors and all operators must be '='
			// go through filters... determine which fieldnumbers are used
			Hashtable fieldNumbers = new Hashtable();
			foreach( ValueFilter filter in filters ) 
			{
				// An index can be recommended only for a pure AND chain of equality tests; one OR
				// or non-equal operator rules out every index.
				if( (filter._connector != FilterConnector.AND && filter._connector != FilterConnector.NONE) || filter._compareOperator != FilterCompareOperator.EQUAL) 
				{
					returnValue = false;
					break;
				}
				try 
				{
					// A field tested twice, e.g. A=1 AND A=2, throws on the duplicate key and
					// makes no index eligible.
					fieldNumbers.Add(filter._fieldNumber, filter._fieldNumber);
				} 
				catch( ArgumentException ) 
				{
					// the fieldnumber was already added, so no index is eligable
					returnValue = false;
				}
			}
			
			if( returnValue == true ) 
			{
				returnValue = false;
				currentRecommendation = Index;
				// Indexes are tried in ordinal order and the first exact match wins. When none
				// matches, currentRecommendation still holds the Index passed in while false is
				// returned.
				for( int x = 0; x < schema.IndexCount; x++ ) 
				{
					int tempIndex = schema.GetIndexNumByOrdinal(x);
					returnValue = DetermineIndexEligability(fieldNumbers, schema, tempIndex);
					if( returnValue == true ) 
					{
						currentRecommendation = tempIndex;
						break;
					}
				}
			}
			
			return returnValue;
		}
		
		private static bool DetermineIndexEligability(Hashtable fieldNumbers, IDataIndexSchema schema, int Index) 
		{
			bool returnValue = true;
			// now, fields in ValueFilter list must match all fields in the this index...
			ArrayList values = new ArrayList(schema.GetIndexFieldNumbers(Index));

			// The field sets must be equal, not just overlapping: a filter on two fields does not
			// pick a three-field index.
			if( fieldNumbers.Count != values.Count ) 
			{
				return false;
			}


			foreach( int value in values ) 
			{
				if( !fieldNumbers.Contains(value) ) 
				{
					returnValue = false;
					break;
				}
			}

			foreach( int fieldnumber in fieldNumbers.Keys ) 
			{
				if (!values.Contains(fieldnumber) ) 
				{
					returnValue = false;
					break;
				}
			}
			return returnValue;
		}
	}
}
