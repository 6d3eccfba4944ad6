/*
 * Holds connection-string settings as key/value pairs in a StringDictionary keyed by the public
 * constants, which tsDbConnection also matches when it parses a string. Parse resets the pairs to
 * defaults and then merges the given string, while ParseAdd merges onto whatever is already there.
 * The typed properties read and write single keys, and some writes clear a related key. Value
 * joins the pairs back into "key=value;..." text.
 */
using System;
using System.Collections.Specialized;
using System.Text;
using Sage.Data.CRE.Transactional;

namespace Sage.Data.CRE
{
	/// <summary>
	/// Summary description for tsDbConnectionString.
	/// </summary>
	public class tsDbConnectionString
	{
		#region Public Constants
		public const string PVD = "provider";
		public const string DBQ = "dbq";
		public const string UID = "uid";
		public const string PWD = "pwd";
		public const string RLS = "rls";
        public const string CCM = "disable_cache_coherency_manager";
		public const string DCC = "do_compatibility_check";
        public const string DEV = "devid";

		/// <summary>
		/// StringDictionary keys are case-insensitive and are stored lower-cased.
		/// </summary>
		private StringDictionary dict;

		#endregion

		#region Constructors

		public tsDbConnectionString() : this(string.Empty)
		{
		}

		public tsDbConnectionString(string cs)
		{
			dict = new StringDictionary();
			Parse(cs);
		}
		#endregion

		#region Indexer

		public string this[string key]
		{
			get
			{
				return dict[key];
			}
			set
			{
				dict[key] = value;
			}
		}
		#endregion

		#region Public Properties

		/// <summary>
		/// This single shared instance starts with the defaults, and any change made through it is
		/// seen by every user.
		/// </summary>
		public static readonly tsDbConnectionString SystemDefault = new tsDbConnectionString();

		public string Provider
		{
			get
			{
				return dict[PVD];
			}
			// The value must match a registered provider ignoring case; it is stored as given, and
			// the database is cleared. An unknown value throws.
			set
			{
				// validate the provider string actually describes a provider
				foreach (string provider in ConnectionFactory.Providers)
				{
					if (string.Compare(value, provider, true) == 0)
					{
						dict[PVD] = value;
						dict[DBQ] = string.Empty;
						return;
					}
				}
				throw new ArgumentOutOfRangeException("Provider", value, "Provider is not a valid provider.");
			}

		}

		public string Database
		{
			get
			{
				return dict[DBQ];
			}
			set
			{
				dict[DBQ] = value;
			}
		}

		public string UserID
		{
			get
			{
				string val = dict[UID];
				if ( val != null)
				{
					return val;
				}
				return string.Empty;
			}
			set
			{
				// Setting the user ID clears the password, so the password has to be set after it.
				dict[UID] = value;
				dict[PWD] = string.Empty;
			}
		}

		public string Password
		{
			get
			{
				string val = dict[PWD];
				if (val != null)
				{
					return val;
				}
				return string.Empty;
			}
			set
			{
				dict[PWD] = value;
			}
		}

		public string DeveloperID
		{
			get
			{
				return dict[DEV];
			}
			set
			{
				dict[DEV] = value;
			}
		}

        public bool DisableCacheCoherencyManager
        {
            get
            {
                // A missing key gives a null string, which Convert.ToBoolean turns into false.
                return Convert.ToBoolean(dict[CCM]);
            }
            set
            {
                dict[CCM] = value.ToString();
            }
        }

		public bool RecordSecurity
		{
			get
			{
				string rlsVal = dict[RLS];
				if (rlsVal == null)
				{
					return false;
				}
				return Convert.ToBoolean(rlsVal);
			}
			set
			{
				dict[RLS] = value.ToString().ToLower();
			}

		}

		public bool CompatibilityCheck
		{
			get
			{
				string dccVal = dict[DCC];
				if (dccVal == null)
				{
					return false;
				}
				return Convert.ToBoolean(dccVal);
			}
			set
			{
				dict[DCC] = value.ToString().ToLower();
			}

		}

		public string Value
		{
			get
			{
				StringBuilder sb = new StringBuilder();
				// Keys come back lower-cased and in no fixed order. Values are not escaped, so a
				// value with ';' breaks a later parse.
				foreach (System.Collections.DictionaryEntry de in dict)
				{
					if (sb.Length > 0)
					{
						sb.Append(";");
					}
					sb.AppendFormat("{0}={1}", de.Key, de.Value);
				}
				return sb.ToString();
			}
		}

		public StringDictionary Dictionary
		{
			get
			{
				return dict;
			}
		}
		#endregion

		#region Public methods
		/// <summary>
		/// Clears every entry, then sets provider "System" and database "local".
		/// </summary>
		public void Defaults()
		{
			dict.Clear();
			dict[PVD] = "System";
			dict[DBQ] = "local";
		}

		public void Parse(string cs)
		{
			Defaults();
			ParseAdd(cs);
		}

		public void ParseAdd(string cs)
		{
			foreach (string pair in cs.Split(';'))
			{
				if (pair.Length > 0)
				{
					// The pair is split at the first '=' only, so "pwd=a=b" stores "a=b". Names
					// are trimmed but values are not, and a pair with no '=' stores an empty
					// value.
					string[] nameVal = pair.Split(new char[] { '=' }, 2);
					string name = nameVal[0].Trim();

					if (name.Length > 0)
					{
						string val = string.Empty;
						if (nameVal.Length > 1)
						{
							val = nameVal[1];
						}

						// The dbq key is matched ignoring case, and its value is un-escaped before
						// storing.
						if( string.Compare(name, DBQ, true) == 0 )
						{
							// un-escape the database name
							dict[name] = ConnectionStringPathEscapeTool.DescapePath( val );
						}
						else
						{
							dict[name] = val;
						}
					}
				}
			}

			// protect against the provider being set to something other than
			// System while the default database was not cleared - probably
			// very common

			if (Provider != "System" && Database == "local")
			{
				// For example, "provider=X" on top of the defaults leaves dbq empty. The provider
				// test is case-sensitive, so "system" also clears a "local" database.
				Database = string.Empty;
			}
		}

		public void Add(string key, string value)
		{
			// Unlike the indexer, Add throws when the key already exists.
			dict.Add(key, value);
		}

		public void Remove(string key)
		{
			dict.Remove(key);
		}
		#endregion
	}
}
