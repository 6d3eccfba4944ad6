/*
 * Extracts numbered sections of a formatted field's text and counts them, using stored procedures
 * on whichever connection StoredProcBase finds active. Fields not marked Formatted pass their text
 * through unchanged and report zero sections.
 */
using System;

using Sage.Data.AOF;
using Sage.Data.CRE;

namespace Sage.Business.CRE
{
    /// <summary>
    /// Summary description for SectionParserImpl.
    /// </summary>
    internal sealed class SectionImpl : StoredProcBase
    {
        /// <summary>
        /// Leaves the base class without a connection manager or metadata loader; only the
        /// constructor below sets them.
        /// </summary>
        private SectionImpl()
        {
        }

        internal SectionImpl(ConnectionManager manager) : base(manager) {}

        #region ISectionParser Members

        internal string GetSection(string tableName, string fieldName, int sectionNum, string text)
        {
            string section = text;

            if (IsFormatted(tableName, fieldName))
            {
                // The section procedure is given unformatted text, so formatting is first stripped
                // off in a separate call.
                string unformattedText = ExecuteScalar(
                    StoredProcs.UnformatText,
                    new string[] {ParamNames.TableName, ParamNames.FieldName, ParamNames.Text},
                    new object[] {tableName, fieldName, text}) as string;

                section = ExecuteScalar(
                    StoredProcs.GetSection,
                    new string[] {
                                     ParamNames.TableName, 
                                     ParamNames.FieldName, 
                                     ParamNames.Section, 
                                     ParamNames.Text
                                 },
                    new object[] {tableName, fieldName, sectionNum, unformattedText}) as string;
            }

            return section;
        }

        internal int GetSectionCount(string tableName, string fieldName)
        {
            int sectionCount = 0;

            if (IsFormatted(tableName, fieldName))
            {
                object result = ExecuteScalar(
                    StoredProcs.GetSectionCount,
                    new string[] {ParamNames.TableName, ParamNames.FieldName},
                    new object[] {tableName, fieldName});
                // A null scalar converts to 0, the same count that unformatted fields report.
                sectionCount = Convert.ToInt32(result);
            }

            return sectionCount;
        }
        #endregion
    }
}
