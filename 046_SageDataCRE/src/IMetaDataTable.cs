/*
 * Contract for one table's metadata: field lookup by name, key and field listing, and a refresh
 * event.
 */
using System.Collections;
using System.Collections.Specialized;

namespace Sage.Data.CRE
{
	public interface IMetaDataTable
	{
		IDataField this[string field]
		{
			get;
		}

		void GetPrimaryKeys(StringCollection keys);

		void GetAllFields(ArrayList fields);

		event RefreshMetaDataHandler RefreshMetaData;
	}
}
