/*
 * Holds everything known about one parsed statement: its raw and original text, name, parameters,
 * query type, fields, values, tables, clauses, aliases, lock and aggregate settings, and
 * validation errors. The parser fills these properties. Code, spAssembly and spClass are set
 * later; the controller sets the last two after compiling. Execute then calls the compiled method
 * by name through reflection. Parameter names move between two spellings, "@" for display and
 * "__param" for use, through the two static translators. Parameterized tables are written as
 * name<Template|Record Type>, and three helpers take that form apart.
 */
using System;
using System.Collections;
using System.Data.OleDb;
using System.Collections.Specialized;
using System.Text.RegularExpressions;
using System.CodeDom;
using System.Reflection;

namespace Sage.Data.CRE
{
	public class StoredProcedure
	{
		public string Name
		{
			get { return _name; }
			set
			{
				_name = value;
			}
		}

		/// <summary>
		/// Parser checks append one message per problem found here and usually clear Valid
		/// alongside.
		/// </summary>
		public ArrayList ErrorList
		{
			get
			{
				return _errors;
			}
		}

		/// <summary>
		/// Adds a CRLF after every message, the last one included, and gives an empty string when
		/// there are none.
		/// </summary>
		public string Errors
		{
			get {
				string tempError = "";
				foreach(string s in _errors) tempError += ( s + "\r\n");
				return tempError;
			}
		}
		
		/// <summary>
		/// The parser looks members up by reflection from the uppercased function text in the
		/// SELECT clause, so renaming a member changes which functions parse.
		/// </summary>
		public enum AggregateFunction
		{
			NONE,
			AVG,
			COUNT,
			MAX,
			MIN,
			SUM
		}

		public AggregateFunction Aggregate
		{
			get {return _aggregateFunction;}
			set {_aggregateFunction = value;}
		}
		
		public bool Valid
		{
			get {return _valid;}
			set {_valid = value;}
		}
		
		/// <summary>
		/// Setting the text marks the procedure valid again, so checks that record failures must
		/// run after it.
		/// </summary>
		public string RawText 
		{
			get { return _rawText; }
			set 
			{ 
				_rawText = value;
				_valid = true;
			}
		}

		public string OriginalText 
		{
			get { return _originalText; }
			set { _originalText = value; }
		}

		public ArrayList Parameters
		{
			get { return _parameters; }
		}

		public StringCollection SelectFields
		{
			get { return _selectFields; }
			set { _selectFields = value; }
		}

		public string SelectStatement
		{
			get { return _selectString; }
			set { _selectString = value; }
		}

		public ArrayList TableNames
		{
			get { return _tableNames;}
			set { _tableNames = value; }
		}

		/// <summary>
		/// GARBAGE is the starting value and means no statement form matched; the parser reports it
		/// as an error.
		/// </summary>
		public enum QueryType
		{
			GARBAGE,
			SELECT,
			UPDATE,
			INSERT,
			DELETE,
			CREATE
		}

		public QueryType TypeOfQuery
		{
			get { return _queryType;}
			set { _queryType = value; }
		}

		public string CommentBlock
		{
			get { return _commentBlock; }
			set { _commentBlock = value; }
		}

		public ArrayList FieldNames
		{
			get { return _fieldNames; }
		}

		public ArrayList FieldValues
		{
			get { return _fieldValues; }
		}

		public string WhereClause
		{
			get { return _whereClause; }
			set { _whereClause = value; }
		}

		public string OrderByClause
		{
			get {return _orderbyClause;}
			set {_orderbyClause = value;}
		}

		public System.CodeDom.CodeMemberMethod Code
		{
			get { return _code;}
			set { _code = value;}
		}

		public Assembly spAssembly
		{
			get { return _assembly; }
			set { _assembly = value; }
		}

		/// <summary>
		/// Instance of the compiled class; Execute returns null while this is unset.
		/// </summary>
		public object spClass
		{
			get { return _instance;}
			set { _instance = value;}
		}

		public bool Distinct
		{
			get {return _distinct;}
			set {_distinct = value;}
		}

		/// <summary>
		/// LOCK comes from SELECT AND LOCK and UNLOCK from an UNLOCK statement.
		/// </summary>
		public enum LockAction
		{
			NONE,
			LOCK,
			UNLOCK
		}

		public LockAction Lock
		{
			get {return _lockAction;}
			set {_lockAction = value;}
		}

		public string FileName 
		{ 
			get { return _fileName; }
			set
			{
				_fileName = value;
			}
		}

		public string DictionaryName 
		{ 
			get { return _dictionaryName; }
			set
			{
				_dictionaryName = value;
			}
		}

		/// <summary>
		/// Stays "0" unless CREATE FILE gives exactly two settings.
		/// </summary>
		public string FileCode
		{
			get { return _fileCode; }
			set
			{
				_fileCode = value;
			}
		}

		/// <summary>
		/// Maps alias to table name; keys compare case-insensitively under the current culture.
		/// </summary>
		public Hashtable TableAliasHash
		{
			get { return _tableAliases; }
		}

		/// <summary>
		/// Maps alias to the original field expression; keys compare case-insensitively.
		/// </summary>
		public Hashtable FieldAliasHash
		{
			get { return _fieldAliases; }
		}

		/// <summary>
		/// Fills the caller's table with original-to-alias pairs; Hashtable.Add throws if that
		/// table already holds one of the originals as a key.
		/// </summary>
		public void GetReverseFieldAliasHash(Hashtable table)
		{
			foreach( string key in FieldAliasHash.Keys)
			{
				table.Add( FieldAliasHash[key], key );
			}
		}

		private ArrayList _parameters = new ArrayList();
		private StringCollection _selectFields = new StringCollection();
		private string _selectString = "";
		private ArrayList _tableNames = new ArrayList();
 		private QueryType _queryType = QueryType.GARBAGE;
 		private ArrayList _fieldNames = new ArrayList();
 		private ArrayList _fieldValues = new ArrayList();
 		private string _whereClause = "";
 		private string _orderbyClause = "";
 		private string _rawText = "";
 		private string _originalText = "";
 		private string _name = "";
 		private System.CodeDom.CodeMemberMethod _code = null;
 		private Assembly _assembly = null;
		private object _instance = null;
		private ArrayList _errors = new ArrayList();
		private bool _valid = false;
		private AggregateFunction _aggregateFunction = AggregateFunction.NONE;
		private bool _distinct = false;
		private LockAction _lockAction = LockAction.NONE;
		private string _fileName = "";
		private string _dictionaryName = "";
		private string _fileCode = "0";
		private string _commentBlock = "";
  	    private Hashtable _tableAliases = new Hashtable(StringComparer.CurrentCultureIgnoreCase);
  	    private Hashtable _fieldAliases = new Hashtable(StringComparer.CurrentCultureIgnoreCase);

		/// <summary>
		/// Looks up a public method named Name on the instance's type and invokes it with the
		/// arguments in order; returns null before an instance is attached.
		/// </summary>
		public object Execute(object[] parameters)
		{
			if(spClass == null)
				return null;

			return spClass.GetType().GetMethod(Name).Invoke(spClass, parameters);
		}

		public static string TranslateParamsForDisplay(string inputString)
		{
			return inputString.Replace("__param", "@");
		}

		public static string TranslateParamsForUse(string inputString)
		{
			return inputString.Replace("@", "__param");
		}
  	    
  	    /// <summary>
  	    /// Captures the text between &lt; and &gt;, limited to letters, digits, underscore, slash,
  	    /// apostrophe, pipe and space.
  	    /// </summary>
  	    private Regex _tableSelect = new Regex(@"<(?'table'[a-zA-Z0-9_/'\| ]*)>");

		public string GetTemplateFromTableParameter(string table)
		{
		    // Without a <...> part the input comes back unchanged, and ParseOutTables relies on
		    // that to detect a missing template. Example: "__paramT<Customer|Type A>" yields
		    // "Customer".
		    string rc = table;

		    Match m = _tableSelect.Match(table);

		    if (m.Success)
		    {
		        string tableInfo = m.Groups["table"].Value;

		        // Format is <TemplateName|Record Type>
		        string[] parts = tableInfo.Split('|');
		        rc = parts[0].Trim();
		    }

		    return rc;
		}

		public string GetRecordTypeFromTableParameter(string table)
		{
		    // Stays empty when there is no <...> part or no pipe inside it; the example above
		    // yields "Type A".
		    string rc = "";

		    Match m = _tableSelect.Match(table);

		    if (m.Success)
		    {
		        string tableInfo = m.Groups["table"].Value;

		        // Format is <TemplateName|Record Type>
		        string[] parts = tableInfo.Split('|');
		        
		        if (parts.Length > 1)
		        {
		            rc = parts[1].Trim();
		        }
		    }


		    return rc;
		}

		public string GetParameterFromTableParameter(string table)
		{
			string rc = table;

			// The greedy group runs up to the last "<", so "__paramT<Customer>" gives "__paramT";
			// input without "<" is returned as is.
			Regex r = new Regex(@"(.*)<.*");
			Match m = r.Match(table);

			if(m.Success)
			{
			   rc = m.Groups[1].Value;
			}

			return rc;
		}
	}
}
