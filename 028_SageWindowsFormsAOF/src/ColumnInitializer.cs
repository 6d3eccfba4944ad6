using System;

using Sage.Data.CRE;
using Sage.Business.CRE;

using Syncfusion.Windows.Forms.Grid;
using Syncfusion.Windows.Forms.Tools;

using System.Data;

namespace Sage.Windows.Forms.AOF
{
    /// <summary>
    /// Initializes a grid column by setting its width, format, justification, and maxlength
    /// according to the metadata definition.
    /// </summary>
    internal class ColumnInitializer : IControlInitializer
    {
        /// <summary>
        /// The grid argument is not stored or used.
        /// </summary>
        public ColumnInitializer(GridDataBoundGrid grid)
        {
        }

        #region IControlInitializer Members
        public bool Initialize(object c, IDataField field, FormattingService services)
        {
            if (field == null)
            {
                return false;
            }

            if (!(c is GridBoundColumn))
            {
                return false;
            }

            GridBoundColumn column = (GridBoundColumn)c;

            column.HeaderText = services.ReplaceRawDescriptions(column.HeaderText);

            // 1/5/2007 The enh database uses the Unicode version of varchar (nvarchar).  Because of this
            // the field length is in bytes and not characters.  Since unicode requires 2 bytes per character it is 
            // twice the size of the data length (e.g., varchar(7) = nvarchar(7) * 2). The setting of the MaxLength
            // is changed so that the column size is used on all String based columns (since it is the true length of
            // the data that the user can enter).  The upcoming internationalization will leverage the unicode data
            // type and support character based lengths and not byte based length which is the case today.
            column.StyleInfo.MaxLength = (field.Formatted || field.DataType != typeof(string) ? field.DefaultWidth : field.ColumnSize);
            column.StyleInfo.HorizontalAlignment = field.AlphaRightJustify ? GridHorizontalAlignment.Right : GridHorizontalAlignment.Left;

            // Field that are Currency EditControl and have a 0 decimal place should use the FieldLength property to fully display the results
            if (column.StyleInfo.CellType.CompareTo("Currency") == 0)
            {
                if (field.NumericDecimalPlaces == 0)
                {
                    // With no decimals, FieldLength replaces the width so the full value can be
                    // entered.
                    column.StyleInfo.MaxLength = field.FieldLength;
                }

                column.StyleInfo.CurrencyEdit.CurrencyDecimalDigits = field.NumericDecimalPlaces;
                // Integer digits are the field length less the decimals; for example length 10
                // with 2 places gives 8.
                column.StyleInfo.CurrencyEdit.CurrencyNumberDigits = field.FieldLength - field.NumericDecimalPlaces;
                column.StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Right;

                if (!field.NumericCommas)
                {
                    column.StyleInfo.CurrencyEdit.CurrencyGroupSeparator = "";
                }
                if (!field.NumericSigned)
                {
                    column.StyleInfo.ValidateValue.Minimum = 0.0;
                }
                // note these are not the same for currency controls
                column.StyleInfo.CurrencyEdit.NullString = field.NumericPrintZero ? "0" : "";
                // Sets the negative currency pattern used by this cell type.
                column.StyleInfo.CurrencyEdit.CurrencyNegativePattern = 1;
            }


            // Field that are NumericEdit EditControl and have a 0 decimal place should use the FieldLength property to fully display the results
            if (column.StyleInfo.CellType.CompareTo("NumericEdit") == 0)
            {
                // A culture is made from the app's current culture when none is set, so number
                // format changes below have a target. The true argument keeps user overrides.
                if (column.StyleInfo.CultureInfo == null)
                {
                    column.StyleInfo.CultureInfo = new System.Globalization.CultureInfo(System.Windows.Forms.Application.CurrentCulture.LCID, true);
                }
                column.StyleInfo.CultureInfo.NumberFormat.CurrencyDecimalDigits = field.NumericDecimalPlaces;
                column.StyleInfo.CultureInfo.NumberFormat.PercentDecimalDigits = field.NumericDecimalPlaces;
                column.StyleInfo.CultureInfo.NumberFormat.NumberDecimalDigits = field.NumericDecimalPlaces;

                if (field.NumericPercent)
                {
                    column.StyleInfo.Format = "P";
                }
                else
                {
                    column.StyleInfo.Format = "N";
                }

                if (field.NumericDecimalPlaces == 0)
                {
                    column.StyleInfo.MaxLength = field.FieldLength;
                }

                column.StyleInfo.CurrencyEdit.CurrencyNumberDigits = field.FieldLength - field.NumericDecimalPlaces;
                column.StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Right;

                if (!field.NumericCommas)
                {
                    // A group size of 0 turns off digit grouping for all three number kinds.
                    column.StyleInfo.CultureInfo.NumberFormat.CurrencyGroupSizes = new Int32[] { 0 };
                    column.StyleInfo.CultureInfo.NumberFormat.NumberGroupSizes = new Int32[] { 0 };
                    column.StyleInfo.CultureInfo.NumberFormat.PercentGroupSizes = new Int32[] { 0 };

                }
                if (!field.NumericSigned)
                {
                    column.StyleInfo.ValidateValue.Minimum = 0.0;
                }
                // note these are not the same for numeric controls
                column.StyleInfo.CurrencyEdit.NullString = field.NumericPrintZero ? "0" : "";
            }

            // Cell controls that are numeric or currency boxes get the same rules as standalone
            // ones.
            if (column.StyleInfo.Control is NumericTextBox)
            {
                // setup a column initializer
                NumericInitializer init = new NumericInitializer();

                // initialize it with some metadata
                init.Initialize(column.StyleInfo.Control, field, services);
            }

            if (column.StyleInfo.Control is CurrencyTextBox)
            {
                // setup a column initializer
                CurrencyTextBoxInitializer init = new CurrencyTextBoxInitializer();

                // initialize it with some metadata
                init.Initialize(column.StyleInfo.Control, field, services);
            }

            if (field.ListData != null && field.ListData.Tables.Count > 0 && field.ListData.Tables[0].Rows.Count > 0)
            {
                column.StyleInfo.DataSource = field.ListData.Tables[0].Copy();
                // Lists from ListData always use Id as the value, unlike custom lists, which use
                // Description for string fields.
                column.StyleInfo.ValueMember = Constants.ID;
                column.StyleInfo.DisplayMember = Constants.DESCRIPTION;
            }
            else if (field.CorrespondenceCode != 0)
            {
                DataTable dt = services.GetCustomListForFieldCode(field.CorrespondenceCode);
                if (dt != null)
                {
                    dt = dt.Copy();
                    CustomListHelper.SanitizeTable(dt);
                    column.StyleInfo.DataSource = dt;
                    column.StyleInfo.ValueMember = field.DataType == typeof(string) ? Constants.DESCRIPTION : Constants.ID;
                    column.StyleInfo.DisplayMember = Constants.DESCRIPTION;
                }
            }
            return true;

        }
        #endregion
    }
}
