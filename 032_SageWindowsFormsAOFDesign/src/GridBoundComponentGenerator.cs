/*
 * Builds the design-time bound columns of a GridDataBoundGrid from a table with one row per data
 * column. Generate destroys and clears the grid's existing columns, then creates one
 * GridBoundColumn component per row, sets its header, mapping, read-only flag, value type and cell
 * type, and assigns the collection back to the grid.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Data;

using Sage.Data;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF.Design
{
    public class GridBoundComponentGenerator : IGenerateBoundComponents
    {
        public void Generate(System.Data.DataTable table, BinderEngine engine, BinderBase binderObject)
        {
            GridBinder binder = (GridBinder)binderObject;
            GridDataBoundGrid grid = (GridDataBoundGrid)binder.GridControl;
            // The grid must be sited in a designer, because the host both destroys the old column
            // components and creates the new ones.
            IDesignerHost host = (IDesignerHost)(grid.Site.GetService(typeof(IDesignerHost)));
            foreach (GridBoundColumn gridBoundColumn in grid.GridBoundColumns)
                host.DestroyComponent(gridBoundColumn);
            grid.GridBoundColumns.Clear();
            GridBoundColumnsCollection collection = null;
            // If no property is named GridBoundColumns, collection stays null, so new columns are
            // never added and null is assigned at the end.
            PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(grid);
            foreach (PropertyDescriptor property in properties) {
                if (property.Name == "GridBoundColumns") {
                    collection = (GridBoundColumnsCollection)property.GetValue(grid);
                    break;
                }
            }
            foreach (DataRow row in table.Rows) {
                // The name joins the engine-cleaned ColumnName, the fixed text
                // _GridBoundColumn_for_ and the grid's component name.
                GridBoundColumn bound = (GridBoundColumn)host.CreateComponent(typeof(GridBoundColumn), engine.CleanName((string)row["ColumnName"]) + "_GridBoundColumn_for_" + TypeDescriptor.GetComponentName(grid));
                bound.StyleInfo.WrapText = false;
                bound.StyleInfo.AutoSize = true;
                // A DBNull BaseColumnName falls back to ColumnName, so a row with ColumnName Total
                // and no base name gets the header Total.
                bound.HeaderText = row["BaseColumnName"] is System.DBNull ? (string)row["ColumnName"] : (string)row["BaseColumnName"];
                bound.MappingName = (string)row["ColumnName"];
                bound.StyleInfo.ReadOnly = (bool)row["IsReadOnly"];
                bound.StyleInfo.CellValueType = (System.Type)row["DataType"];
                bound.StyleInfo.StrictValueType = true;
                // A combo box is used only when a ListData column exists and holds a DataSet whose
                // first table has a row; otherwise the data type picks the cell type.
                if (row.Table.Columns.Contains("ListData") &&
                    row["ListData"] != null && !(row["ListData"] is System.DBNull) &&
                    ((DataSet)row["ListData"]).Tables.Count > 0 &&
                    ((DataSet)row["ListData"]).Tables[0].Rows.Count > 0) {
                    bound.StyleInfo.CellType = "ComboBox";
                    bound.StyleInfo.DropDownStyle = GridDropDownStyle.Exclusive;
                }
                else {
                    switch (((System.Type)row["DataType"]).FullName) {
                        case "System.DateTime":
                            bound.StyleInfo.CellType = "MonthCalendar";
                            break;
                        case "System.Boolean":
                            bound.StyleInfo.CellType = "CheckBox";
                            break;
                        case "System.UInt32":
                        case "System.UInt64":
                        case "System.UInt16":
                        case "System.Int32":
                        case "System.Int64":
                        case "System.Int16":
                        case "System.Double":
                            // Integer types and Double get their style from the engine; Decimal,
                            // Single and other unlisted types fall through to TextBox.
                            engine.NumericComponent(bound.StyleInfo,((System.Type)row["DataType"]).FullName);
                            break;
                        default:
                            bound.StyleInfo.CellType = "TextBox";
                            break;
                    }
                }
                if (collection != null)
                    collection.Add(bound);
            }
            grid.GridBoundColumns = collection;
        }
    }
}
