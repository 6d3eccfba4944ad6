/*
 * Declares a contract for reading and moving the current row, counting rows, fetching row text and
 * naming the table and field of an object passed as o, plus a BestFit event.
 */
using System.Windows.Forms;

namespace Sage.Windows.Forms.AOF
{
	public enum BestFitType {Accumulate, SimpleString}; 
	public delegate void BestFitHandler(object sender, BestFitEventArgs e);

	public interface IBestFitAdapter
	{
		int GetCurrentRowIndex(object o);
		void SetCurrentRowIndex(object o, int index);
		int GetRowCount(object o);
		string GetRowValue(object o, int rowIndex);
		string GetSourceTableName(object o);
		string GetCurrentFieldName(object o);
		event BestFitHandler BestFit;
	}
}
