/*
 * Holds the table, column and stored-procedure names that the formatting service refers to.
 * Procedure identifiers are built once in a static constructor from the shared install location
 * returned by Paths.ResolveUrl. Each identifier has the form "assembly path;type name;procedure
 * name".
 */
using Sage.Configuration;

namespace Sage.Business.CRE
{
    /// <summary>
    /// Summary description for Tables.
    /// </summary>
    internal sealed class Tables
    {
        public Tables()
        {
        }

        /// <summary>
        /// SYSTEM TABLES
        /// </summary>
        internal static readonly string SystemKeyFieldsTable = "FLD_TS_FIELDS";
        internal static readonly string SystemSectionsTable = "FLD_TS_SECTIONS";
        internal static readonly string SystemCustomListsTable = "FLD_TS_CUSTOM_LISTS";

        /// <summary>
        /// ACCOUNTING TABLES
        /// </summary>
        internal static readonly string AccountingSectionsTable = "CTL_TS_SECTIONS";
        internal static readonly string AccountingCustomListsTable = "CTL_TS_CUSTOM_LISTS";
        internal static readonly string CustomListsTable = "CustomLists";
    }

    /// <summary>
    /// Summary description for Field.
    /// </summary>
    internal sealed class Fields
    {
        public Fields()
        {
        }

        /// <summary>
        /// Column names; FormatChoice filters custom lists on Description and Default.
        /// </summary>
        internal static readonly string FieldCode = "FieldCode";
        internal static readonly string Default = "Default";
        internal static readonly string Description = "Description";
        internal static readonly string Length = "Length";
        internal static readonly string Section = "Section";
        internal static readonly string Id = "Id";
    }

    /// <summary>
    /// Summary description for StoredProc.
    /// </summary>
    internal sealed class StoredProc
    {
        static StoredProc()
        {
            // The resolved assembly path and its type name are joined by a semicolon; the
            // procedure name is appended below after another one.
            string accountingProcPath = string.Format("{0}{1}",
                Sage.Configuration.Paths.ResolveUrl
					("tsPath://Shared/" + "Sage" + (char)46 + "Business" + (char)46 + "CRE" + (char)46 + "FormattingServiceSP.dll"), 
                ";Sage.Business.CRE.FormattingServiceSP");
            string systemProcPath = string.Format("{0}{1}",
                Sage.Configuration.Paths.ResolveUrl
					("tsPath://Shared/" + "Sage" + (char)46 + "Business" + (char)46 + "CRE" + (char)46 + "FormattingServiceSysSP.dll"), 
                ";Sage.Business.CRE.FormattingServiceSysSP");

            SystemKeyFieldsSp = string.Format("{0};spSysFields", systemProcPath);
            SystemSectionsSp = string.Format("{0};spSysSections", systemProcPath);
            SystemCustomListsSp = string.Format("{0};spSysCustomLists", systemProcPath);

            // FormatCommandProvider prefixes these two with "call" for the data layer.
            AccountingSectionsSp = string.Format("{0};spSections", accountingProcPath);
            AccountingCustomListsSp = string.Format("{0};spCustomLists", accountingProcPath);
        }

        /// <summary>
        /// The null initializers run before the static constructor body, which then assigns all
        /// five of these fields, so none stays null once the type is used.
        /// </summary>
        internal static readonly string SystemKeyFieldsSp = null;
        internal static readonly string SystemSectionsSp = null;
        internal static readonly string AccountingSectionsSp = null;

        internal static readonly string SystemCustomListsSp = null;
        internal static readonly string AccountingCustomListsSp = null;
    }
}
