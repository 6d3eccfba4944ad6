namespace Sage.Data.CRE.Transactional {
	//-- StandardConsts
	#region StandardConsts
	public sealed class StandardConsts {
		#region Indexes
		public sealed class Indexes {
			/// <summary>
			/// -1 means no index is selected. This matches the -1 that
			/// ValueFilter.GetOtherFieldNumber uses for "no field".
			/// </summary>
			public const string NoKey_Name = "NoKey";
			public const int NoKey_Num = -1;
			public const string PrimaryKey_Name = "PrimaryKey";
			/// <summary>
			/// The primary key is index 0, so alternate keys are expected to be numbered from 1.
			/// </summary>
			public const int PrimaryKey_Num = 0;
		}
		#endregion Indexes
	}
	#endregion StandardConsts

	//-- ValueFilter
	#region ValueFilter
	public class ValueFilter {
		/// <summary>
		/// The value to be compared to the field value.
		/// </summary>
		public object Value {
			get {
				return _value;
			}
		}

		/// <summary>
		/// Indicates whether to do a case insensitive comparison
		/// </summary>
		public bool CaseInsensitive {
			// _stringCompareOperator defaults to CASE_INSENSITIVE, so a new filter compares
			// strings case-insensitively unless that is changed.
			get {
				return (_stringCompareOperator == StringCompareOperator.CASE_INSENSITIVE);
			}
		}

		/// <summary>
		/// The operator to use to do the comparison
		/// </summary>
		public FilterCompareOperator Operator {
			get {
				return _compareOperator;
			}
		}

		/// <summary>
		/// The connector to use to combine this valueFilter with others.
		/// </summary>
		public FilterConnector Connector {
			get {
				return _connector;
			}
		}

		/// <summary>
		/// The field with which to combine 
		/// </summary>
		public int FieldNumber
		{
			get { return _fieldNumber; }
		}

		/// <summary>
		/// Indicates whether the FieldNumber is to be compared to the value or vice versa.
		/// </summary>
		public bool ValueIsFieldNumber
		{
			get { return _valueIsFieldNumber; }
		}

		/// <summary>
		/// Gets the FieldNumber of the other field being compared...
		/// Default is -1 which indicates a non-valid field number is being used...
		/// </summary>
		public virtual int GetOtherFieldNumber() {
			// The base filter compares a field with a constant, so there is no other field.
			// Subclasses override this to return a real field number.
			return -1;
		}

		//-- Native Members...
		public object _value = null;
		public StringCompareOperator _stringCompareOperator = StringCompareOperator.CASE_INSENSITIVE;
		public FilterCompareOperator _compareOperator = FilterCompareOperator.EQ;
		public FilterConnector _connector = FilterConnector.NONE;
		/// <summary>
		/// Field number 0 is the default until a caller sets it.
		/// </summary>
		public int _fieldNumber = 0;
		public bool _valueIsFieldNumber = false;
	}//public class ValueFilter
	#endregion ValueFilter

}//namespace Sage.Data.CRE.Transactional
