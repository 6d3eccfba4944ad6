/*
 * Contract through which a combo drop grid gets its rows, column setup and text handling. The
 * implementer supplies the DataTable, headings, hidden columns, per-column widths and comparers,
 * formats typed text, checks it for an exact match, and can be asked to requery.
 */
using System;
using System.ComponentModel;
using System.Collections.Specialized;
using System.Data;

namespace Sage.Windows.Forms.Shared
{
	public interface IComboDropGridDataProvider
    {
        DataTable           GridDataSource      { get; }
        StringCollection    ColumnHeadings      { get; }
        StringCollection    HiddenColumns       { get; }
        string              MetaDataTableName   { get; }
        string              DefaultValueMember  { get; }

        void        Validate(object sender, CancelEventArgs e);     // Required
        event EventHandler DataSourceRequeried;     // Required
        
        int         GetDefaultColumnWidth  (string strColumn);
        int         GetMaxColumnWidth      (string strColumn);
        string      Format                 (string text);
        /// <summary>
        /// Reports whether the text matches an entry exactly; how matching works is left to the
        /// implementer.
        /// </summary>
        bool        FindExact              (string text);
        void        Requery();
        System.Collections.IComparer GetComparer            (string strColumnName);
    }
}
