using System;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Name and type pair describing one field.
	/// </summary>
	internal struct FieldSchemaInfo
	{
		/// <summary>
		/// The name of the field
		/// </summary>
		public string FieldName;
		/// <summary>
		/// The type of the field.
		/// </summary>
		public Type FieldType;

		/// <summary>
		/// Constructs a new schema.
		/// </summary>
		/// <param name="name">The name of the field.</param>
		/// <param name="type">The type of the field.</param>
		public FieldSchemaInfo(string name, Type type)
		{
			FieldName = name;
			FieldType = type;
		}
	}
}
