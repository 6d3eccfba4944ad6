/*
 * Checks DataRow values against column metadata loaded for a source database table, with
 * caller-supplied overrides for required fields, signedness and numeric limits. Field metadata is
 * fetched per column name through GetMetaDataField. ValidateColumn picks a string, integer or
 * double check by the metadata type, while CheckRequiredFields picks a Require method by the
 * DataColumn's own type. Every check builds an error string and hands it to ReportError, which
 * posts a RowColumnException to the global message board and throws it, so each call stops at the
 * first failure. SourceTableName must be set before any lookup, and changing it empties the cache
 * of failed field names.
 */
using System;
using System.Collections.Specialized;
using System.Data;
using System.Reflection;
using System.Resources;

using Sage.AOF;
using Sage.Diagnostics;
using Sage.Messaging;
using Sage.Data.AOF;
using Sage.Data.CRE;

namespace Sage.Business.CRE
{
    internal class MetaDataTableValidator
    {
        public MetaDataTableValidator()
        {
        }

        /// <summary>
        /// Assigning a different name empties _bogusFieldCache, because names that failed for one
        /// table may resolve for another. Assigning the same name keeps the cache.
        /// </summary>
        public string SourceTableName
        {
            get { return _sourceTableName; }

            set
            {
                if(_sourceTableName != value)
                {
                    _bogusFieldCache.Clear();
                }
                _sourceTableName = value;
            }
        }

        /// <summary>
        /// Column names treated as required by FieldIsRequired even when the metadata does not mark
        /// them so. Callers fill the collection through this getter.
        /// </summary>
        public StringCollection AdditionalRequiredFields
        {
            get { return _additionalRequiredFields; }
        }

        /// <summary>
        /// Keyed by column name. Each value goes through Convert.ToBoolean in NumericIsSigned and
        /// takes precedence over the metadata's signed flag.
        /// </summary>
        public System.Collections.Hashtable SignedNumericOverrides
        {
            get { return _signedNumericOverrides; }
        }

        /// <summary>
        /// Keyed by column name. Each value's ToString() becomes both the lower bound and the text
        /// shown in the out-of-range message, for integer and double fields alike.
        /// </summary>
        public System.Collections.Hashtable MinimumValueOverrides
        {
            get { return _minimumValueOverrides; }
        }

        /// <summary>
        /// Keyed by column name. Each value's ToString() becomes both the upper bound and the text
        /// shown in the out-of-range message.
        /// </summary>
        public System.Collections.Hashtable MaximumValueOverrides
        {
            get { return _maximumValueOverrides; }
        }

        /// <summary>
        /// Validates only columns whose value differs from the original, or from the column default
        /// for added rows. The first failing column throws, so later columns of the row are not
        /// checked.
        /// </summary>
        public void ValidateAllDirtyFields(DataRow row)
        {
            foreach (DataColumn c in row.Table.Columns)
            {
                if (ColumnHasChanged(row, c))
                {
                    // Columns without metadata are skipped here even when they changed.
                    IDataField field = GetMetaDataField(c.ColumnName);

                    if (field != null)
                    {
                        // Reads the Default version: the proposed value while the row is being
                        // edited, the current one otherwise.
                        ValidateColumn(row, c, row[c, DataRowVersion.Default]);
                    }
                }
            }
        }

        /// <summary>
        /// Chooses the check by the metadata type, not the DataColumn type. Columns without
        /// metadata, and types other than string, the 16- and 32-bit integers, byte, sbyte and
        /// double, pass without any check.
        /// </summary>
        public void ValidateColumn(DataRow row, DataColumn col, object proposedValue)
        {
            IDataField field = GetMetaDataField(col.ColumnName);

            if(null != field)
            {
                if (field.DataType == typeof(string))
                {
                    ValidateStringField(field, row, col, proposedValue);
                }
                else if (field.DataType == typeof(UInt16) || field.DataType == typeof(UInt32) || field.DataType == typeof(Int16) || field.DataType == typeof(Int32) || field.DataType == typeof(byte) || field.DataType == typeof(sbyte))
                {
                    ValidateIntegerField(field, row, col, proposedValue);
                }
                else if (field.DataType == typeof(double))
                {
                    ValidateDoubleField(field, row, col, proposedValue);
                }
            }
        }


        /// <summary>
        /// Reports an error if a key column of an existing row would receive a value
        /// different from its original one.
        /// </summary>
        /// <param name="row">The dataRow to analyze</param>
        /// <param name="col">The column on the datarow to be checked out</param>
        /// <param name="proposedValue">The prospective value for the column in question</param>
        public void ValidateColumnCanChange(DataRow row, DataColumn col, object proposedValue)
        {
            IDataField field = GetMetaDataField(col.ColumnName);

            if(null!=field && null != proposedValue && true == field.IsKeyColumn)
            {
                // Only rows that already have an Original version are checked, so an Added row may
                // still change its key.
                if(row.RowState == DataRowState.Unchanged || row.RowState == DataRowState.Modified)
                {
                    // Equals also compares types, so a boxed Int32 5 against an original Int16 5
                    // counts as a change.
                    if(false == proposedValue.Equals(row[col, DataRowVersion.Original]))
                    {
                        // This is the only check that passes the Change hint; the other errors use
                        // the overload without a hint.
                        ReportError(row, col, GetResourceString("ValidateColumnCanChangeError"), DataRowAction.Nothing, RowColumnException.MessageHint.Change);
                    }
                }
            }
                
        }

        private void ValidateStringField(IDataField field, DataRow row, DataColumn col, object proposedValue)
        {
            string strError = "";
            // A DBNull value is not checked here; whether it is allowed is left to
            // CheckRequiredFields.
            if (proposedValue != DBNull.Value )
            {
                string strTemp = proposedValue.ToString();

                // A non-zero CorrespondenceCode means the allowed values or the length come from
                // the formatting service rather than from ColumnSize.
                if (field.CorrespondenceCode != 0)
                {
                    if (field.AlphaChoice)
                    {
                        // Any exception while fetching or scanning the custom list is swallowed
                        // and the value then passes. A null list also passes.
                        try
                        {
                            DataTable dt = Formatter.GetCustomListForFieldCode(field.CorrespondenceCode);
                            if (null != dt)
                            {
                                // Matching is against the Description column and ignores case, so
                                // "abc" matches "ABC".
                                if (false == StringInCustomList(strTemp, dt.Rows))
                                {
                                    strError = String.Format(GetResourceString("ValidateAlphaChoiceError"), strTemp);
                                }
                            }
                        } catch{}
                    }
                    else
                    {
                        // Starts from ColumnSize so that a throwing GetSectionLength leaves the
                        // column size in place, and a section length of 0 falls back to it too.
                        // Example: ColumnSize 10 and section length 4 make "ABCDE" (5 characters)
                        // fail.
                        int iLen = field.ColumnSize;
                        try
                        {
                            iLen = Formatter.GetSectionLength(field.CorrespondenceCode, field.SectionNumber);
                            if (0 == iLen)
                            {
                                iLen = field.ColumnSize;
                            }
                        } catch {}

                        if (strTemp.Length > iLen)
                        {
                            strError = String.Format(GetResourceString("ValidateStringLengthError"), strTemp, iLen);
                        }
                    }
                }
                else if (strTemp.Length > field.ColumnSize)
                {
                    strError = String.Format(GetResourceString("ValidateStringLengthError"), strTemp, field.ColumnSize);
                }

                // The capitals check runs only when the length or list check passed, so at most
                // one message is produced.
                if (0 == strError.Length)
                {		// check for capitalization
                    if (field.AlphaCapitals)
                    {
                        // Only lowercase characters fail; digits, punctuation and uncased
                        // characters are accepted. For example, "AB1-c" fails on the "c".
                        bool bFound = false;
                        foreach (char c in strTemp)
                        {
                            if (Char.IsLower(c))
                            {
                                bFound = true;
                                break;
                            }
                        }

                        if ( bFound )
                        {
                            strError = String.Format(GetResourceString("ValidateStringCaseError"), strTemp);
                        }
                    }	// end if value needs to be uppercase
                }	// end if no other errors found
            }	// end if value isn't NULL

            // An empty strError makes ReportError return without doing anything.
            ReportError(row, col, strError, DataRowAction.Nothing);
        }

        private void ValidateIntegerField(IDataField field, DataRow row, DataColumn col, object proposedValue)
        {
            string strError = "";
            if (proposedValue != DBNull.Value )
            {
                // Fields with a list of items accept only values found in the Id column of the
                // first table of ListData. A null data set or table skips the check.
                if (field.NumItems > 0)
                {
                    if (proposedValue == DBNull.Value)
                    {
                        strError = String.Format(GetResourceString("ValidateIntegerItemsError"), proposedValue);
                    }
                    else
                    {
                        DataSet dsTemp = field.ListData;
                        if (null != dsTemp)
                        {
                            DataTable dtTemp = dsTemp.Tables[0];
                            if (null != dtTemp)
                            {
                                // Single quotes are doubled so the value can sit inside the
                                // filter's quoted literal. For example, the value 5 builds the
                                // filter Id='5'.
                                DataRow[] rows = dtTemp.Select(string.Format("Id='{0}'", proposedValue.ToString().Replace("'", "''")));
                                if (rows.Length <= 0)
                                {
                                    // A value whose text is empty is shown as "Blank" in the
                                    // message.
                                    strError = String.Format(GetResourceString("ValidateIntegerItemsError"), (proposedValue.ToString().Length == 0) ? "Blank" : proposedValue);
                                }
                            }
                        }
                    }
                }
                else
                {
                    // Get the value as a signed long, but just compare to the embedded min/max values
                    long lValue = System.Convert.ToInt64(proposedValue);

                    string strMin = "";
                    string strMax = "";

                    // The limit helpers also fill strMin and strMax with the text used in the
                    // message. Example: a signed field of FieldLength 3 allows -999 to 999, and an
                    // unsigned one allows 0 to 999.
                    long lMinValue = GetLongMin(field, ref strMin);
                    long lMaxValue = GetLongMax(field, ref strMax);

                    // Both bounds are inclusive.
                    if(lValue < lMinValue || lValue > lMaxValue)
                    {
                        strError = string.Format(GetResourceString("ValueOutOfRange"), strMin, strMax);
                    }
                }
            }

            ReportError(row, col, strError, DataRowAction.Nothing); 
        }

        // Only checks the value against the digits allowed by the metadata.
        private void ValidateDoubleField(IDataField field, DataRow row, DataColumn col, object proposedValue)
        {
            string strError = "";
            if (proposedValue != DBNull.Value )
            {
                // Rounds to the field's decimal places before comparing, so 99999.994 with 2
                // places becomes 99999.99 and passes a maximum of 99999.99.
                double testValue = System.Math.Round(System.Convert.ToDouble(proposedValue),field.NumericDecimalPlaces);

                string strMin = "";
                string strMax = "";

                // Example: FieldLength 7 with 2 decimal places gives -99999.99 to 99999.99 for a
                // signed field, or 0 to 99999.99 for an unsigned one.
                double minVal	= GetDoubleMin(field, ref strMin);
                double maxVal	= GetDoubleMax(field, ref strMax);

                if(testValue < minVal || testValue > maxVal)
                {
                    strError = String.Format(GetResourceString("ValueOutOfRange"), strMin, strMax);
                } // end chunk of error processing
            } // end if the data value is supplied

            ReportError(row, col, strError, DataRowAction.Nothing); 
		}	// end ValidateDoubleField method


        /// <summary>
        /// Visits every column of the row's table, including those without metadata, which can
        /// still be required through AdditionalRequiredFields. The action is carried into any
        /// RowColumnException.
        /// </summary>
        public void CheckRequiredFields(DataRow row, DataRowAction action)
        {
            foreach(DataColumn c in row.Table.Columns)
            {
                CheckRequiredField(GetMetaDataField(c.ColumnName), c, row, action);
            }
        }


        private void CheckRequiredField (IDataField field, DataColumn column, DataRow row, DataRowAction action )
        {
            if(FieldIsRequired(field, column) && false == ExistingColumnIsUnchanged(row, column) )
            {
                // Dispatch uses the DataColumn type here, unlike ValidateColumn, which uses the
                // metadata type. Columns of other types, such as decimal or Int64, are never
                // required-checked.
                if (column.DataType == typeof(string))
                {
                    RequireStringField(column, row, action);
                }
                else if (column.DataType == typeof(UInt16) || column.DataType == typeof(UInt32) || column.DataType == typeof(Int16) || column.DataType == typeof(Int32) || column.DataType == typeof(Byte) || column.DataType == typeof(SByte))
                {
                    RequireIntegerField(column, row, action);
                }
                else if (column.DataType == typeof(double))
                {
                    RequireDoubleField(column, row, action);
                }
                else if (column.DataType == typeof(DateTime))
                {
                    RequireDateTimeField(column, row, action);
                }
                else if (column.DataType == typeof(bool))
                {
                    RequireBooleanField(column, row, action);
                }
			}
        }	// end CheckRequiredField method

        /// <summary>
        /// Check to see whether this is an existing row whose column is about to be set exactly to the same value
        /// it already has - this is a valid case even if the column is otherwise required.
        /// </summary>
        /// <param name="row">DataRow in question</param>
        /// <param name="column">The column to check against</param>
        /// <returns>True if the column keeps its original value</returns>
        private static bool ExistingColumnIsUnchanged(DataRow row, DataColumn column)
        {
            bool bRetVal = false;

            if(DataRowState.Modified == row.RowState ||  DataRowState.Unchanged == row.RowState)
            {
                if(row.HasVersion(DataRowVersion.Original))
                {
                    // row[column] reads the Default version, so during an edit the proposed value
                    // is compared with the original one.
                    bRetVal = row[column].Equals(row[column, DataRowVersion.Original]);
                }
            }

            return bRetVal;
        }


		private bool FieldIsRequired(IDataField field, DataColumn column)
        {
            bool required = false;

			if(null != field)
			{
                // A field with a list of items (NumItems > 0) is required even when its Required
                // flag is false.
                required = field.Required || field.NumItems > 0;
            }

            if(!required)
            {
                // Also consulted when no metadata exists, so extra required names work for any
                // column of the table.
                required = _additionalRequiredFields.Contains(column.ColumnName);
            }
            return required;
        }


        private void RequireStringField(DataColumn column, DataRow row, DataRowAction action)
        {
            string strError = "";
            // DBNull and an empty string both count as missing; whitespace-only text passes.
            if ( row[column] == System.DBNull.Value )
            {
                strError = GetResourceString("RequiredFieldError");
            }
            else
            {
                string strTemp = System.Convert.ToString(row[column]);
                if ( 0 == strTemp.Length )
                {
                    strError = GetResourceString("RequiredFieldError");
                }
            }

            ReportError(row, column, strError, action);
        }


        private void RequireIntegerField(DataColumn column, DataRow row, DataRowAction action)
        {
            string strError = "";
            if ( row[column] == System.DBNull.Value )
            {
                strError = GetResourceString("RequiredFieldError");
            }
            else
            {
                // Converting to decimal lets every integer type compare against zero the same way.
                // A value of 0 counts as missing, so a required integer field must be non-zero.
                decimal iTemp = System.Convert.ToDecimal(row[column]);
                if ( 0 == iTemp)
                {
                    strError = GetResourceString("RequiredFieldError");
                }
            }

            ReportError(row, column, strError, action);
        }

        
        private void RequireDoubleField(DataColumn column, DataRow row, DataRowAction action)
        {
            string strError = "";
            if ( row[column] == System.DBNull.Value )
            {
                strError = GetResourceString("RequiredFieldError");
            }
            else
            {
                // As with integers, 0.0 counts as missing for a required double.
                decimal dTemp = System.Convert.ToDecimal(row[column]);
                if ( 0 == dTemp)
                {
                    strError = GetResourceString("RequiredFieldError");
                }
            }

            ReportError(row, column, strError, action);
        }


        private void RequireDateTimeField(DataColumn column, DataRow row, DataRowAction action)
        {
            string strError = "";
            // Only DBNull fails; any date value is accepted.
            if ( row[column] == System.DBNull.Value )
            {
                strError = GetResourceString("RequiredFieldError");
            }

            ReportError(row, column, strError, action);
        }


        private void RequireBooleanField(DataColumn column, DataRow row, DataRowAction action)
        {
            string strError = "";
            // false is an accepted value; only DBNull fails.
            if ( row[column] == System.DBNull.Value )
            {
                strError = GetResourceString("RequiredFieldError");
            }

            ReportError(row, column, strError, action);
        }


        private static bool ColumnHasChanged(DataRow row, DataColumn c)
        {
            bool bChanged = false;

            // For added rows the value is compared with DefaultValue by object reference. A column
            // still holding the DBNull default therefore counts as unchanged.
            if ( DataRowState.Added == row.RowState )
                bChanged = !(row[c] == c.DefaultValue);			// check for new row outside of defaults
            else if ( row.HasVersion(DataRowVersion.Original))	// check for changed value
            {
                // Only rows that have an Original version are compared. A row without one, such as
                // a detached row, counts as unchanged.
                object originalValue = row[c, DataRowVersion.Original];
                object currentVal = row[c];

                // A null current value counts as changed. Otherwise Equals decides, so DBNull
                // against DBNull counts as unchanged.
                if(null != currentVal)
                {
                    bChanged = !(currentVal.Equals(originalValue));
                }
                else
                {
                    bChanged = true;
                }
            }
            return bChanged;
        }

        /// <summary>
        /// Posts the exception to the global message board under the Validator message type before
        /// throwing it, so subscribers get the error even when the caller catches the exception. An
        /// empty error string does nothing.
        /// </summary>
        private static void ReportError(DataRow row, DataColumn column, string strError, DataRowAction action)
        {
            if(strError.Length > 0)
            {
                WorkingSet ws = new WorkingSet();
                RowColumnException rce = new RowColumnException(row, column.ColumnName, strError, action);

                ws.MessageBoard(WorkingSetScope.Global).SendMessage(new MessageTypeDescriptor("Validator").Xml, rce);

                throw rce;
            }
        }

        /// <summary>
        /// Same as the overload above, but builds the exception with MessageType.Error and the
        /// given hint.
        /// </summary>
        private static void ReportError(DataRow row, DataColumn column, string strError, DataRowAction action, RowColumnException.MessageHint eHint)
        {
            if(strError.Length > 0)
            {
                WorkingSet ws = new WorkingSet();
                RowColumnException rce = new RowColumnException(row, column.ColumnName, strError, action, RowColumnException.MessageType.Error, eHint);

                ws.MessageBoard(WorkingSetScope.Global).SendMessage(new MessageTypeDescriptor("Validator").Xml, rce);

                throw rce;
            }
        }

        /// <summary>
        /// Returns null for names in _bogusFieldCache and for names that yield no field. A
        /// DataException from loading or indexing adds the name to the cache, so it is not looked
        /// up again until SourceTableName changes. The ArgumentException for missing table metadata
        /// is not caught and reaches the caller.
        /// </summary>
        private IDataField GetMetaDataField(string fieldName)
        {
            IDataField field = null;

            if(false == _bogusFieldCache.Contains(fieldName))
            {
                IMetaDataTable metaDataTable;

                try
                {
                    metaDataTable = _metaDataLoader.GetMetaData(SourceTableName, MetaDataLoader.ConnectionType.System);
                    if (null == metaDataTable)
                    {
                        throw new ArgumentException(string.Format("No metadata could be located for {0}", SourceTableName));
                    }

                    field = metaDataTable[fieldName];
                }
                catch (DataException)
                {
                    _bogusFieldCache.Add(fieldName);
                }



            }

            return field;
        }

        #region private/protected members
        private string _sourceTableName;
        /// <summary>
        /// Created on first use from the MetaDataTableValidatorErrorStrings resources of the
        /// executing assembly.
        /// </summary>
        ResourceManager Resources
        {
            get
            {
                if(null == _resourceManager)
                {
                    _resourceManager = new ResourceManager("Sage.Business.CRE.MetaDataTableValidatorErrorStrings", System.Reflection.Assembly.GetExecutingAssembly());
                }
                return _resourceManager;
            }
        }

        /// <summary>
        /// Created on first use and reused for later list and section-length lookups.
        /// </summary>
        FormattingService Formatter
        {
            get
            {
                if(null == _formattingService)
                {
                    _formattingService = new FormattingService();
                }
                return _formattingService;
            }
        }

        string GetResourceString(string resourceID)
        {
            // Uses the current thread culture, so messages follow the caller's culture setting.
            return Resources.GetString(resourceID, System.Threading.Thread.CurrentThread.CurrentCulture);
        }

        private long GetLongMin(IDataField field, ref string strMin)
        {
            // The way an overriden min value is stored here is as a string version of the minimum number that is
            // expected to be returned at this point, so we just convert them to a long when handling the override here.
            if(_minimumValueOverrides.Contains(field.ColumnName))
            {
                strMin = _minimumValueOverrides[field.ColumnName].ToString();
                // The override text is parsed as Int32, so for example "-50" yields a bound of
                // -50, while text outside the Int32 range throws OverflowException.
                return System.Convert.ToInt32(strMin);
            }

            // We check for SOCSEC and NOT signed rather than SOCSEC and signed 
            // since the signed check on non-numeric fields always returns 
            // false, but for safety we will check the field type anyway, just
            // in case we erroneously mark a non-numeric field as signed.
            if(field.FieldType == X_SOCSEC || false == NumericIsSigned(field))
            {
                // An unsigned or X_SOCSEC field has a lower bound of 0 whatever its FieldLength.
                strMin = "0";
                return 0;
            }
            else
            {
                // For example, FieldLength 4 gives "-9999".
                strMin = Get9sString(field.FieldLength, 0, true);
                return System.Convert.ToInt64(strMin);
            }
        }

        const string X_SOCSEC = "X_SOCSEC";

        private long GetLongMax(IDataField field, ref string strMax)
        {
            // The way an overriden max value is stored here is as a string version of the maximum number that is
            // expected to be returned at this point, so we just convert them to a long when handling the override here.
            if(_maximumValueOverrides.Contains(field.ColumnName))
            {
                strMax = _maximumValueOverrides[field.ColumnName].ToString();
                return System.Convert.ToInt32(strMax);
            }

            // X_SOCSEC fields are capped at nine 9s (999999999) whatever their FieldLength.
            if(field.FieldType == X_SOCSEC)
            {
                strMax = Get9sString(9, 0, false);
            }
            else
            {
                // A FieldLength of 0 or less yields "0", so only 0 is allowed unless an override
                // is set.
                strMax = Get9sString(field.FieldLength, 0, false);
            }
            return System.Convert.ToInt64(strMax);
        }

        private double GetDoubleMin(IDataField field, ref string strMin)
        {
            // The way an overriden min value is stored here is as a string version of the minimum number that is
            // expected to be returned at this point, so we just convert them to a double when handling the override here.
            if(_minimumValueOverrides.Contains(field.ColumnName))
            {
                strMin = _minimumValueOverrides[field.ColumnName].ToString();
                return System.Convert.ToDouble(strMin);
            }

            double minVal;

            if(false == NumericIsSigned(field))
            {
                strMin = "0";
                minVal = 0.0;
            }
            else 
            {
                // A signed field whose type is not double keeps double.MinValue as its bound, and
                // that value's text is used in the message.
                minVal = double.MinValue;
                strMin = minVal.ToString();

                if(field.DataType == typeof(double))
                {
                    // The digits before the point are FieldLength minus the decimal places, so
                    // FieldLength 7 with 2 places gives "-99999.99".
                    strMin = Get9sString(field.FieldLength - field.NumericDecimalPlaces,
                        field.NumericDecimalPlaces, 
                        true);

                    minVal = System.Convert.ToDouble(strMin);
                }
            }

            return minVal;
        }

        private double GetDoubleMax(IDataField field, ref string strMax)
        {
            // The way an overriden max value is stored here is as a string version of the maximum number that is
            // expected to be returned at this point, so we just convert them to a double when handling the override here.
            if(_maximumValueOverrides.Contains(field.ColumnName))
            {
                strMax = _maximumValueOverrides[field.ColumnName].ToString();
                return System.Convert.ToDouble(strMax);
            }

            // double.MaxValue stays the bound when the field type is not double.
            double maxVal = double.MaxValue;
            strMax = maxVal.ToString();


            if(field.DataType == typeof(double))
            {
                strMax = Get9sString(field.FieldLength - field.NumericDecimalPlaces, 
                    field.NumericDecimalPlaces, 
                    false);

                maxVal = System.Convert.ToDouble(strMax);
            }

            return maxVal;
        }

        /// <summary>
        /// Builds the largest number with the given digit counts, or its negative. For example, (3,
        /// 2, true) gives "-999.99", (2, 0, false) gives "99", and zero digits before the point
        /// give a leading "0", so (0, 2, false) gives "0.99".
        /// </summary>
        private static string Get9sString(int preDecimalDigits, int postDecimalDigits, bool bNegative)
        {
            string strRetVal = "";
            string strNineI = "0";

            if(preDecimalDigits > 0)
            {
                strNineI =  new string('9', preDecimalDigits);
            }


            string strNineJ = "";
            if(postDecimalDigits > 0)
            {
                strNineJ =  new string('9', postDecimalDigits);
            }

            if(bNegative)
            {
                if(strNineJ.Length > 0)
                {
                    strRetVal = string.Format("-{0}.{1}", strNineI, strNineJ);
                }
                else
                {
                    strRetVal = string.Format("-{0}", strNineI);
                }
            }
            else 
            {
                if(strNineJ.Length > 0)
                {
                    strRetVal = string.Format("{0}.{1}", strNineI, strNineJ);
                }
                else
                {
                    strRetVal = string.Format("{0}", strNineI);
                }
            }

            return strRetVal;
        }

        private bool NumericIsSigned(IDataField field)
        {
            // If a partner has overriden the (meta)data with the signed/unsigned nature of a
            // numeric field, check it here and apply their opinion first.
            
            if(_signedNumericOverrides.Contains(field.ColumnName))
            {
                // Convert.ToBoolean accepts both bool values and "true"/"false" strings stored in
                // the table.
                return Convert.ToBoolean(_signedNumericOverrides[field.ColumnName]);
            }
            // Unsigned checks for safety - since the data dictionary will say
            // that these fields can be interpreted as signed and the .ColumnFieldChecks
            // method doesn't know the CorrespondenceCode.
            if(field.DataType == typeof(byte) || field.DataType == typeof(sbyte) 
                || field.DataType == typeof(ushort) || field.DataType == typeof(uint))
            {
                return false;
            }
            else
            {
                return field.NumericSigned;
            }
        }

        private static bool StringInCustomList(string sValue, DataRowCollection rows)
        {
            bool bRetVal = false;

            foreach(DataRow r in rows)
            {
                // The (string) cast throws for a DBNull Description. Inside ValidateStringField
                // that exception is swallowed and the value passes. The loop stops at the first
                // match.
                if(0 == string.Compare((string)r["Description"], sValue, true))
                {
                    bRetVal = true;
                    break;
                }
            }

            return bRetVal;
        }

        ResourceManager _resourceManager = null;
        FormattingService _formattingService = null;

        /// <summary>
        /// One loader for this validator, queried on every field lookup that is not cached as
        /// failed.
        /// </summary>
        MetaDataLoader _metaDataLoader = new MetaDataLoader();
        /// <summary>
        /// Names whose metadata lookup threw a DataException; cleared when SourceTableName changes
        /// to a new name.
        /// </summary>
        StringCollection _bogusFieldCache = new StringCollection();

        /// <summary>
        /// These collections are exposed through the getters above and keyed by DataColumn name.
        /// </summary>
        StringCollection _additionalRequiredFields = new StringCollection();
        System.Collections.Hashtable _signedNumericOverrides = new System.Collections.Hashtable();
        System.Collections.Hashtable _minimumValueOverrides = new System.Collections.Hashtable();
        System.Collections.Hashtable _maximumValueOverrides = new System.Collections.Hashtable();
        #endregion
    }
}
