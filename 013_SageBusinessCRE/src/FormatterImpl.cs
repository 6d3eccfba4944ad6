/*
 * Formats and unformats field text using table metadata found through StoredProcBase. A field with
 * metadata has its text trimmed and length-checked, and then one route is chosen. An alpha-choice
 * field is matched against its custom list from the FormatReaderWriter; a formatted field is sent
 * to a stored procedure on the active connection; a phone field goes through a shared
 * PhoneFormatter. NeedsFormatting applies the same three tests, so callers can tell when
 * FormatText would leave text alone.
 */
using System;
using System.Data;

using Sage.Data.AOF;
using Sage.Data.CRE;

namespace Sage.Business.CRE
{
    /// <summary>
    /// This class provides the formatting operations for the Formatting Service.
    /// </summary>
    internal sealed class FormatterImpl : StoredProcBase
    {
        /// <summary>
        /// Static, so a single formatter instance is shared by every FormatterImpl; it is created
        /// on first use by the PhoneFormatter property.
        /// </summary>
        private static PhoneFormatter _phoneFormatter = null;
        private FormatReaderWriter _reader = null;

        internal FormatterImpl(ConnectionManager manager, FormatReaderWriter reader) : base(manager)
        {
            _reader = reader;
        }

        #region IFormatter Methods

        /// <summary>
        /// Fields with no metadata come back exactly as passed in, without trimming. A trimmed text
        /// longer than the allowed width throws DataException before any formatting is attempted.
        /// </summary>
        internal string FormatText(string tableName, string fieldName, string text, int sectionNumber)
        {
            string formattedText = text;

            // Clean up text before sending it to dataprovider for formatting.
            IDataField dataField = GetMetaField(tableName, fieldName);

            if (dataField != null)
            {
				string trimmedText = TrimText(dataField, text);

				// Checked before Formatted, so a field that is both an alpha choice and formatted
				// is handled only as a choice.
				if (dataField.CorrespondenceCode != 0 && dataField.AlphaChoice) // if Alpha Choice
				{
                    formattedText = FormatChoice(dataField, trimmedText);
                }
                else if(dataField.Formatted)
                {
                    // When passing in a -1 for section, use the stored procedure
                    // that formats without a section.
                    if(sectionNumber >= 0)
                    {
                        // Example: a sectionNumber of 0 or 2 selects this procedure, while the -1
                        // passed by the three-argument overload selects the one below. A
                        // non-string result, such as a database null, becomes null through the as
                        // cast.
                        formattedText = ExecuteScalar(
                            StoredProcs.FormatTextWithSection,
                            new string[] 
                                {
                                    ParamNames.TableName, 
                                    ParamNames.FieldName, 
                                    ParamNames.Text, 
                                    ParamNames.Section
                                },
                            new object[] 
                                {
                                    tableName,
                                    fieldName,
                                    trimmedText,
                                    sectionNumber
                                }) as string;
                    }
                    else
                    {
                        formattedText = ExecuteScalar(
                            StoredProcs.FormatText,
                            new string[] 
                                {
                                    ParamNames.TableName, 
                                    ParamNames.FieldName, 
                                    ParamNames.Text
                                }, 
                            new object[] 
                                {
                                    tableName, 
                                    fieldName, 
                                    trimmedText
                                }) as string;
                    }
				}
                else if (dataField.FieldType == FieldTypes.Phone)
                {
                    formattedText = FormatPhone(trimmedText);
                }
            }

            return formattedText;
        }

        /// <summary>
        /// Passes -1 so the stored procedure without a section is used.
        /// </summary>
        internal string FormatText(string tableName, string fieldName, string text)
        {
            return FormatText(tableName, fieldName, text, -1);
        }
        
        /// <summary>
        /// Unlike FormatText, the text is neither trimmed nor length-checked, and only fields
        /// marked Formatted are sent to the procedure.
        /// </summary>
        internal string UnformatText(string tableName, string fieldName, string text)
        {
            string unformattedText = text;

            if (IsFormatted(tableName, fieldName))
            {
                unformattedText = ExecuteScalar(
                    StoredProcs.UnformatText,
                    new string[] {ParamNames.TableName, ParamNames.FieldName, ParamNames.Text},
                    new object[] {tableName, fieldName, text}) as string;
            }

            return unformattedText;
        }

        internal bool NeedsFormatting(string tableName, string fieldName)
        {
            IDataField dataField = GetMetaField(tableName, fieldName);

            return
                (
                dataField != null
                &&
                (
                dataField.Formatted ||
                dataField.FieldType == FieldTypes.Phone ||
                (dataField.CorrespondenceCode != 0 && dataField.AlphaChoice)
                )
                );
        }

        #endregion

        #region Support methods

        private string FormatPhone(string phone)
        {
            string formattedPhone = phone;

            if (PhoneFormatter.ShouldFormat(phone))
            {
                formattedPhone = PhoneFormatter.Format(phone);
            }

            return formattedPhone;
        }

        /// <summary>
        /// An empty choice or a missing reader returns the input unchanged.
        /// </summary>
        private string FormatChoice(IDataField dataField, string choice)
        {
            string formattedChoice = choice;

            if(this._reader != null &&
               (choice.Length > 0))
            {
                DataTable customListTable = this._reader.CustomListTable(dataField.CorrespondenceCode);

                if(customListTable != null)
                {
                    // Matches non-default rows whose description equals the choice; single quotes
                    // are doubled so a value like O'Neil stays inside the filter literal.
                    string query = String.Format("{0}='{1}' AND {2}='FALSE'",
                                                 Fields.Description,
                                                 choice.Replace("'", "''"),        // escape the quote
                                                 Fields.Default);
        
                    DataRow[] rows = customListTable.Select(query);

                    // Only a single match replaces the text with the stored description; no match
                    // or several matches keep the caller's text.
                    if((rows != null) &&
                       (rows.Length == 1))
                    {
                        formattedChoice = rows[0][Fields.Description].ToString();
                    }
                }
            }

            return formattedChoice;
        }

        private PhoneFormatter PhoneFormatter
        {
            get
            {
                if (_phoneFormatter == null)
                {
                    _phoneFormatter = new PhoneFormatter();
                }

                return _phoneFormatter;
            }
        }

		private string TrimText(IDataField dataField, string text)
		{
			string trimmedText = text.Trim();

			// Formatted fields are limited by their default display width, others by their column
			// size. Example: with a ColumnSize of 10, a trimmed text of 12 characters throws,
			// while 10 characters passes.
			int length = dataField.Formatted ? dataField.DefaultWidth : dataField.ColumnSize;

			if (length < trimmedText.Length)
			{
				throw new DataException
					(
					string.Format
					(
					"Data field cannot be greater than {0} characters in length.", 
					length
					)
					);
			}

			return trimmedText;
		}

        #endregion
    }
}
