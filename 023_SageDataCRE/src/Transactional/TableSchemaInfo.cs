/*
 * Names one table and its type, as returned by a cursor factory's GetTables.
 */
namespace Sage.Data.CRE.Transactional
{
	internal struct TableSchemaInfo
	{
		public string TableName;
		public string TableType;

		public TableSchemaInfo(string name, string type)
		{
			TableName = name;
			TableType = type;
		}
	}
}
