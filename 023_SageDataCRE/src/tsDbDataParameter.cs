/*
 * Holds command parameters. Each parameter keeps its value next to a CLR CoreType, which comes
 * from one of three places: the (name, value) constructor takes it from the value's runtime type,
 * the typed constructors take it as given, and the DbType setter derives it through SQLParameter.
 * GetConvertedValue then turns Value into that type. tsDataParameterCollection stores parameters
 * in an ArrayList and finds them by name with a case-insensitive linear scan, so when two share a
 * name the first one wins.
 */
namespace Sage.Data.CRE
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Data;

	/// <summary>
	/// A command parameter. CoreType is the CLR type the command declares for it
	/// ("CREATE PROCEDURE sp (@name System.String) AS ..."); setting DbType sets CoreType by the
	/// xSQL type rules.
	/// </summary>
	[ToolboxItem(false)]
	public class tsDbDataParameter : Component, IDbDataParameter
	{
		private string _name = null;
		private object _value = null;
		/// <summary>
		/// Stays object until a constructor or the DbType setter gives a more specific type.
		/// </summary>
		private Type _coreType = typeof(object);
		private DbType _dbType = DbType.Object;
		private int _size = 0;
		private string _sourceColumn = "";
		private ParameterDirection _direction = ParameterDirection.Input;
		private DataRowVersion _sourceVersion = DataRowVersion.Current;

		public tsDbDataParameter() {}

		public tsDbDataParameter(string name, object value)
		{
			_name = name;
			_value = value;
			// A null value has no runtime type to take, so CoreType stays object.
			if (value != null)
			{
				_coreType = value.GetType();
			}
		}

		/// <summary>
		/// Chains to the typed constructor first, so every field is set before the parameter joins
		/// the container; a null container only skips registration.
		/// </summary>
		public tsDbDataParameter(IContainer container, string name, Type type, int size, string sourceColumn, ParameterDirection direction, DataRowVersion sourceVersion)
			: this(name, type, size, sourceColumn, direction, sourceVersion)
		{
			if (container != null)
			{
				container.Add(this);
			}
		}

		public tsDbDataParameter(string name, Type type, int size, string sourceColumn, ParameterDirection direction, DataRowVersion sourceVersion)
		{
			_name = name;
			_coreType = type;
			_size = size;
			_sourceColumn = sourceColumn;
			_direction = direction;
			_sourceVersion = sourceVersion;
		}

		public Type CoreType
		{
			get { return _coreType; }
			set { _coreType = value; }
		}

		/// <summary>
		/// The value converted to CoreType; null and DBNull give null.
		/// </summary>
		public object GetConvertedValue()
		{
			if (_value == null || _value is DBNull)
			{
				return null;
			}
			// Convert.ChangeType throws InvalidCastException when the value is neither
			// IConvertible nor already of CoreType. For example, "42" with CoreType Int32 gives
			// the integer 42.
			return Convert.ChangeType(_value, _coreType);
		}

		public DbType DbType
		{
			get { return _dbType; }
			set
			{
				// Builds a one-parameter declaration such as "@p String" for DbType.String and
				// lets SQLParameter parse it. If Initialize throws, neither _dbType nor _coreType
				// changes, because both are assigned after it.
				SQLParameter parameter = new SQLParameter();
				parameter.Initialize("@p " + value);
				_dbType = value;
				_coreType = parameter.DataType;
			}
		}

		public ParameterDirection Direction
		{
			get { return _direction; }
			set { _direction = value; }
		}

		public bool IsNullable
		{
			get { return true; }
		}

		public string ParameterName
		{
			get { return _name; }
			set { _name = value; }
		}

		public string SourceColumn
		{
			get { return _sourceColumn; }
			set { _sourceColumn = value; }
		}

		public DataRowVersion SourceVersion
		{
			get { return _sourceVersion; }
			set { _sourceVersion = value; }
		}

		public object Value
		{
			get { return _value; }
			set { _value = value; }
		}

		public byte Precision
		{
			get { return 0; }
			set { }
		}

		public byte Scale
		{
			get { return 0; }
			set { }
		}

		public int Size
		{
			get { return _size; }
			set { _size = value; }
		}
	}

	/// <summary>
	/// The parameters of a tsDbCommand, found by name in any case.
	/// </summary>
	public class tsDataParameterCollection : ArrayList, IDataParameterCollection
	{
		/// <summary>
		/// The parameter of that name, or null.
		/// </summary>
		public tsDbDataParameter this[string parameterName]
		{
			get
			{
				int index = IndexOf(parameterName);
				// An unknown name gives null here rather than an exception.
				return index < 0 ? null : (tsDbDataParameter)this[index];
			}
		}

		object IDataParameterCollection.this[string parameterName]
		{
			get { return this[parameterName]; }
			// For an unknown name IndexOf returns -1, and the ArrayList indexer then throws
			// ArgumentOutOfRangeException instead of adding the parameter.
			set { this[IndexOf(parameterName)] = value; }
		}

		public bool Contains(string parameterName)
		{
			return IndexOf(parameterName) >= 0;
		}

		public int IndexOf(string parameterName)
		{
			for (int i = 0; i < Count; i++)
			{
				// Compares in the current culture, ignoring case, so "@Name" and "@NAME" find the
				// same parameter.
				if (String.Compare(((IDataParameter)this[i]).ParameterName, parameterName, true) == 0)
				{
					return i;
				}
			}
			return -1;
		}

		public void RemoveAt(string parameterName)
		{
			// An unknown name reaches RemoveAt(-1), which throws ArgumentOutOfRangeException.
			RemoveAt(IndexOf(parameterName));
		}
	}
}
