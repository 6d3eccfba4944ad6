using System;

namespace Sage.Data.CRE.Transactional {
	//-- FieldAttribute - (String Name , int FieldNum)
	#region FieldAttribute
	/// <summary>
	/// The FieldAttribute provides Naming, Field Number Mapping, and Primary Key Membership information
	/// to the Transactional DataBridge for a set of fields determind at runtime based upon a connected
	/// document based data store.
	/// </summary>
	[AttributeUsage(AttributeTargets.Field)]
	public sealed class FieldAttribute : Attribute {

		/// <summary>
		/// Initializes a new instance of the FieldAttribute class.
		/// </summary>
		/// <param name="name">Name of the mapped field</param>
		/// <param name="num">Field number of the mapped field</param>
		public FieldAttribute(string name, int num) : this(name,num,false) {}
		/// <summary>
		/// Initializes a new instance of the FieldAttribute class.
		/// </summary>
		/// <param name="name">Name of the mapped field</param>
		/// <param name="num">Field number of the mapped field</param>
		/// <param name="key">True to specify that the mapped field is a Primary Key value/</param>
		public FieldAttribute(string name, int num, bool key) {
			_name = name;
			_num = num;
			_key = key;
			// Ignore and Internal always start false. Only named attribute arguments change them.
			_ignore = false;
		}//public FieldAttribute(string name, int num, bool key)

		//-- Data Adapter Configurator properties
		/// <summary>
		/// Gets the name of the field this attribute decorates.  Scope-Qualified Names
		/// must use the syntax <u>TableName</u>.<u>FielName</u>
		/// </summary>
		public string Name		{ get { return _name; } }
		/// <summary>
		/// Gets the number of the field this attribute decorates.
		/// </summary>
		public int    Number	{ get { return _num; } }
		/// <summary>
		/// Gets or sets a value indicating whether or not this field attribute decorates
		/// a primary key field.  Field must be an integer type.
		/// </summary>
		public bool   Key		
		{ 
			get { return _key; }
			set {
				// Key can only be turned on, and only on a non-internal field. Setting it to false
				// is silently ignored.
				if ( value && !_internal ) {
					_key = value;
				}
			}
		}
		/// <summary>
		/// Gets or sets a value indicating whether or not to skip the field decorated by this FieldAttribute
		/// in the configuration wizard.
		/// </summary>
		public bool   Ignore	{ get { return _ignore; } set { _ignore = value; } }

		/// <summary>
		/// Gets or sets a value indicating whether or not this field is an internal CRE implementation field and should
		/// not be fed to the <b>DataBridge</b> to be used in the configuration or operation of the <b>DataSet</b>.
		/// </summary>
		/// <remarks>
		/// The CRE makes extensive use of internal fields.  These fields form a part of the object structure
		/// but are not meant to be used by any configuration or routine.  It is important to understand that
		/// these fields may have names that could collide with a real name with an application's dictionary.  In order
		/// to prevent this from happening, the CRE client code uses a naming convention for such labels.  They
		/// should be written in all upper case characters and prefixed with "INTERNAL_".  This changes the semantic of the field
		/// attribute such that the CRE and DataBridgeFactory will completely ignore these fields.
		/// </remarks>
		public bool   Internal	
		{ 
			get { return _internal; } 
			set {
				_internal = value;
				// The key flag is cleared whenever Internal is set. Together with the Key setter,
				// an internal field ends up with no key whichever order the named arguments are
				// applied in.
				_key = false;	//	Cannot have an Internal key
			}
		}


		//-- Native Members... 
		string _name;
		int _num;
		bool _key;
		bool _ignore;
		bool _internal;

	}//public sealed class FieldAttribute : Attribute
	#endregion FieldAttribute
}//namespace Sage.Data.CRE.Transactional
