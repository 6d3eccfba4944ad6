using System;
using System.Data;
using System.Collections.Specialized;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;
using Sage.Data.AOF;
using Sage.AOF;
using Sage.Messaging;
using Sage.Diagnostics;

namespace Sage.Business.Shared.GovernmentFields
{
	/// <summary>
	/// GovernmentFieldValidation contains the shared code for validating government fields.
	/// Current Fields include:
	///		SIN - Social Insurance Number and its associate Check Digit
	///		Business Number
	///		Bank Routing Number
	/// </summary>
	[ComVisible( true )]
	public class GovernmentFieldValidation
	{
		private string _formattedSin = "";
		private string _socialInsuranceNumber = "Social Insurance Number";
		private string _errorImproperLength = "The {0} must be in the format 999 999 999.";
		private string _errorNumbersOnly = "The {0} must only contain numbers.";
		private string _errorCheckDigit = "Incorrect check digit - the check digit should be {0}.";
		private string _errorInvalidBusinessNumber = "Invalid Business Number format. The format should be 999999999RP9999";
		private string _errorInvalidRoutingNumber = "Invalid Bank Routing Number.";
		private string _errorInfo = "";

		/// <summary>
		/// Constructor.
		/// </summary>
		public GovernmentFieldValidation()
		{
		}

		/// <summary>
		/// Validate the bank routing number using the long type.  The number must be of the correct
		/// length to be considered valid.
		/// The algorithm that calculates the check digit can be found at:
		/// http://www.fis.utoronto.ca/undergrad/services/forms/cpa11.asp
		/// </summary>
		/// <param name="routingNumber">Long. The bank number.</param>
		/// <returns>True if a valid number.  Otherwise, false.</returns>
		public bool IsValidBankRoutingNumber( long routingNumber )
		{
			try
			{
				// Convert.ToString drops leading zeros; padding gives a routing number that begins
				// with 0 its 9 digits back.
				return IsValidBankRoutingNumber( Convert.ToString( routingNumber ).PadLeft( 9, '0' ) );
			}
			catch( Exception e )
			{
				this._errorInfo = e.Message;
				return false;
			}
		}

		/// <summary>
		/// Validate the bank routing number using the double type.  The number must be of the correct
		/// length to be considered valid.
		/// The algorithm that calculates the check digit can be found at:
		/// http://www.fis.utoronto.ca/undergrad/services/forms/cpa11.asp
		/// </summary>
		/// <param name="routingNumber">Double. The bank number.</param>
		/// <returns>True if a valid number.  Otherwise, false.</returns>
		public bool IsValidBankRoutingNumber( double routingNumber )
		{
			try
			{
				return IsValidBankRoutingNumber( Convert.ToString( routingNumber ).PadLeft( 9, '0' ) );
			}
			catch( Exception e )
			{
				this._errorInfo = e.Message;
				return false;
			}
		}

		/// <summary>
		/// Validate the bank routing number.  The string must be a valid numeric string
		/// and must be of the correct length to be considered valid.
		/// The algorithm that calculates the check digit can be found at:
		/// http://www.fis.utoronto.ca/undergrad/services/forms/cpa11.asp
		/// </summary>
		/// <param name="fullRoutingNumber">String. The bank number.</param>
		/// <returns>True if a valid number.  Otherwise, false.</returns>
		public bool IsValidBankRoutingNumber( string fullRoutingNumber )
		{
			// Exactly 9 characters: 8 weighted digits followed by one check digit.
			if( fullRoutingNumber.Length != 9 )
			{
				this._errorInfo = this._errorInvalidRoutingNumber;
				return false;
			}

			try
			{
				int checkDigit = Convert.ToInt32( fullRoutingNumber.Substring( fullRoutingNumber.Length - 1, 1 ) );
				string routingNumber = fullRoutingNumber.Substring( 0, fullRoutingNumber.Length - 1 );
				int[] weight = { 3, 7, 1 };
				int sumDigitValues = 0;

				// Starts at 0 because routingNumber always has 8 characters here. Weights cycle
				// 3,7,1 by position. For 12345678 the sum is 3+14+3+12+35+6+21+56 = 150, which
				// gives check digit 0, so "123456780" passes.
				for( int j = 8 - routingNumber.Length; j < 8; j ++ )
				{
					sumDigitValues = sumDigitValues + Convert.ToInt32( routingNumber.Substring( j, 1 ) ) * weight[ j % 3 ];
				}

				// A sum ending in 0 would give 10; it is mapped to 0 so the check digit stays one
				// digit.
				int cDigit = 10 - sumDigitValues % 10;
				if( cDigit == 10 )
				{
					cDigit = 0;
				}

				if( cDigit != checkDigit )
				{
					this._errorInfo = String.Format( CultureInfo.InvariantCulture, this._errorCheckDigit, cDigit );
					return false;
				}
			}
			catch( Exception e )
			{
				this._errorInfo = e.Message;
				return false;
			}

			return true;
		}

		/// <summary>
		/// The business number is 15 characters long.  It consists of
		/// the 9-digit SIN followed by 2 characters for the type and 4 digits for the account number.  The format
		/// is 999999999RP9999 where all the 9's are digits.
		/// </summary>
		/// <param name="businessNumber"></param>
		/// <returns>True if the number is valid.  Otherwise, false.</returns>
		public bool IsValidBusinessNumber( string businessNumber )
		{
			// The || chain short-circuits, so the Substring calls only run once the length is
			// known to be 15. The "RP" match ignores case.
			if ( businessNumber.Length != 15 ||
				!IsNumber(businessNumber.Substring( 0, 9 )) ||
				!IsNumber(businessNumber.Substring( 11, 4 )) ||
				string.Compare( businessNumber.Substring( 9, 2 ), "RP", true, CultureInfo.InvariantCulture ) != 0 )
			{
				this._errorInfo = this._errorInvalidBusinessNumber;
				return false;
			}

			// the following statement should always succeed because all the conditions for success
			// are being checked in the above if statement
			string sin = businessNumber.Substring( 0, 9 );
			try
			{
				// The first nine digits must also pass the SIN check digit, so an otherwise
				// well-formed number can still be rejected.
				return IsValidSin( ConvertSinStringToInt( sin ) );
			}
			catch( GovernmentFieldValidationException e )
			{
				this._errorInfo = e.Message;
				return false;
			}
		}

		/// <summary>
		/// This methods checks for the proper length, and whether all the characters are numeric and then validates
		/// the check digit.
		/// </summary>
		/// <param name="sin">String. The Social Insurance Number complete with embedded spaces.</param>
		/// <returns>True if a valid SIN otherwise false.</returns>
		public bool IsValidSin( string sin )
		{
			try
			{
				int sinInt = this.ConvertSinStringToInt( sin );
				return IsValidSin( sinInt );	
			}
			catch( GovernmentFieldValidationException e )
			{
				this._errorInfo = e.Message;
				return false;
			}

		}

		public bool IsValidSin( int sin )
		{
			// This range allows only nine-digit values with a nonzero first digit, which
			// ValidCheckDigit relies on when it reads index 8. A SIN written with a leading 0 is
			// rejected here.
			if( sin < 100000000 || sin > 999999999 )
			{
				this._errorInfo = String.Format( CultureInfo.InvariantCulture,
					this._errorImproperLength, this._socialInsuranceNumber );
				return false;
			}

			try
			{
				if( this.ValidCheckDigit( sin ) )
				{
					// FormattedSin is updated only on success, so after a failed call it still
					// holds the last valid SIN.
					this._formattedSin = FormatSin( sin );
					return true;
				}
				else
					return false;
			}
			catch( GovernmentFieldValidationException e )
			{
				this._errorInfo = e.Message;
				return false;
			}
		}

		/// <summary>
		/// Set by IsValidSin*() method - access it when the function returns a false.
		/// </summary>
		public string ErrorInfo
		{
			get
			{
				return this._errorInfo;
			}
		}

		/// <summary>
		/// Set by IsValidSin*() method - access it when the function returns true.
		/// </summary>
		public string FormattedSin
		{
			get
			{
				return this._formattedSin;
			}
		}

		/// <summary>
		/// Static method that will take an int that represents a SIN and will insert the required dashes.
		/// </summary>
		/// <param name="unformattedSin">The SIN without dashes.</param>
		/// <returns>String, the SIN as a properly formatted string.</returns>
		[ComVisible( false ) ]
		public static string FormatSin( int unformattedSin )
		{
			if ( unformattedSin < 100000000 || unformattedSin > 999999999 )
			{
				return "";
			}

			string s = Convert.ToString( unformattedSin );
			StringBuilder sb = new StringBuilder( s );
			// The second dash goes at 7, not 6, because the first insert moved the text right.
			// 130692544 becomes "130-692-544".
			sb.Insert( 3, "-" );
			sb.Insert( 7, "-" );
			return sb.ToString();
		}

		private bool IsNumber( string stringToCheck )
		{
			foreach( char c in stringToCheck )
			{
				if( !Char.IsDigit( c ) )
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Returns true or throws; it never returns false. Example 130 692 544: odd positions
		/// 1+0+9+5 = 15; even positions doubled 6, 12, 4, 8 give digit sums 6+3+4+8 = 21; the total
		/// is 36, so the check digit is 10-6 = 4, which matches the last digit.
		/// </summary>
		private bool ValidCheckDigit( int sin )
		{

			// The way SIN's work is that there are odd-numbered digits and even-numbered digits.  The first digit is 
			// number 1, the second is number 2.  The odd-numbered digits are summed while the even-numbered digits
			// are themselves doubled and then all the digits of the even numbers are summed and the sums are added 
			// together.  That combined sum should end in 0 and if it does then the number is valid.

			string s = Convert.ToString( sin );
			int oddDigits = 0;
			int evenSum = 0;
			int checkDigit = 0;

			int checkDigitTest = Convert.ToInt32( s.Substring( 8, 1 ) );

			for( int odd = 0; odd <= 6; odd += 2 )
			{
				oddDigits += Convert.ToInt32( s.Substring( odd, 1 ) );
			}

			for( int even = 1; even <= 7; even += 2 )
			{
				int currentBit = Convert.ToInt32( s.Substring( even, 1 ) ) * 2;
				string doubledCurrentBit = Convert.ToString( currentBit );
				for( int doubleBit = 0; doubleBit < doubledCurrentBit.Length; doubleBit ++ )
				{
					evenSum += Convert.ToInt32( doubledCurrentBit.Substring( doubleBit, 1 ) );
				}
			}

			string temp = Convert.ToString( oddDigits + evenSum );
			int lastDigit = Convert.ToInt32( temp.Substring( temp.Length - 1, 1 ) );
			if( lastDigit == 0 )
			{
				checkDigit = 0;
			}
			else
			{
				checkDigit = 10 - lastDigit;
			}

			if( checkDigit != checkDigitTest )
			{
				throw new GovernmentFieldValidationException( string.Format(CultureInfo.InvariantCulture, this._errorCheckDigit, checkDigit) );
			}

			return true;
		}

		private int ConvertSinStringToInt( string sin )
		{
			// remove spaces
			sin = sin.Trim();

			StringBuilder sinBuffer = new StringBuilder();

			// extract the numbers into a stringbuffer
			// check that only contains numbers and the proper sizes are met
			for( int sinIndex = 0; sinIndex < sin.Length; sinIndex ++ )
			{
				string element = sin.Substring( sinIndex, 1 );
				// Spaces and dashes may appear anywhere and are skipped, so "130-692-544" and "130
				// 692 544" both convert.
				if( !element.Equals( " " ) && !element.Equals( "-" ) )
				{
					if( !Char.IsDigit( element.ToCharArray( 0, 1 )[ 0 ] ) )
					{
						throw new GovernmentFieldValidationException( string.Format(
							CultureInfo.InvariantCulture, this._errorNumbersOnly, this._socialInsuranceNumber ) );
					}

					// Add the current bit to our stringbuffer
					sinBuffer.Append( element );
					// check we haven't gone too far
					if( sinBuffer.Length > 9 )
					{
						throw new GovernmentFieldValidationException( string.Format(
							CultureInfo.InvariantCulture, this._errorImproperLength, this._socialInsuranceNumber ) );
					}
				}
			}

			if( sinBuffer.Length == 0 )
			{
				throw new GovernmentFieldValidationException( string.Format(
					CultureInfo.InvariantCulture, this._errorImproperLength, this._socialInsuranceNumber ) );
			}

			// Convert numeric data to a int value
			int sinInt = Convert.ToInt32( sinBuffer.ToString() );
			return sinInt;
		}
	}

	public class SocialInsuranceNumberValidationAgent : Agent
	{
		private RowColumnException _warning = null;
		private string _dataSetName = "";
		private string _dataTableName = "";
		private StringCollection _sinColumns = new StringCollection();
		private bool _bChanged = false;

		/// <summary>
		/// Validate Social Insurance Numbers.  It is instantiated in the Agent. Constructor Section of the XML.
		/// </summary>
		public SocialInsuranceNumberValidationAgent()
		{
		}

		/// <summary>
		/// This method gets called when the working set is resolved for the agent.
		/// The method hooks up events to our methods for the DataTable that holds the SIN values.
		/// </summary>
		protected override void OnActivate()
		{
			DataTable dt = this.GetDataTable();
			if( dt != null )
			{
				// ColumnChanging records a warning before the value is stored, and ColumnChanged
				// posts it after, so the message only goes out once the edit has gone through.
				dt.ColumnChanged += new DataColumnChangeEventHandler( dt_ColumnChanged );
				dt.ColumnChanging += new DataColumnChangeEventHandler( dt_ColumnChanging );
			}
		}

		/// <summary>
		/// Finds the data.  It will find the
		/// data whether it is in the working set directly or if it is one of the global data sets.
		/// </summary>
		/// <returns></returns>
		private DataTable GetDataTable()
		{
			ArgumentValidator.ValidateNonEmptyString( this.DataTableName, "DataTableName", this.GetType().FullName );
			DataTable dt = null;
			// When DataSetName is set, only that DataSet is searched. If it or the table is
			// missing, dt stays null and goes to the null check; there is no fallback to a table
			// stored directly in the working set.
			if( this.DataSetName != null && this.DataSetName != string.Empty )
			{
				if( this.workingSet.Contains( this.DataSetName ) )
				{
					DataSet data = ( DataSet ) this.workingSet.GetValue( this.DataSetName );
					if( data != null && data.Tables.Contains( this.DataTableName ) )
					{
						dt = data.Tables[ this.DataTableName ];
					}
				}
			}
			else if( this.workingSet.Contains( this.DataTableName ) )
			{
				dt = ( DataTable ) this.workingSet.GetValue( this.DataTableName );
			}

			ArgumentValidator.ValidateNonNullReference( dt, "DataTable", this.GetType().FullName );
			return dt;
		}

		/// <summary>
		/// Validate the SIN.  Only applies to the columns specified in the agent configuration. Checks the incoming proposed SIN
		/// to verify that it has the valid length, is the correct type (numeric) and has the proper check digit.
		/// It also verifies that we are not in Undo mode since we don't want validation to occur there.
		/// </summary>
		/// <param name="sender">The object that sent the event.  Ignored.</param>
		/// <param name="e">Event Argument.  Contains the information we need.</param>
		private void dt_ColumnChanging( object sender, DataColumnChangeEventArgs e )
		{
			if( this._sinColumns.Contains( e.Column.ColumnName ) )
			{
				// DBNull and empty values are skipped because their ToString is empty. Re-entering
				// the current value is also skipped, and the undo check runs last because it sends
				// a message.
				if ( !this._bChanged &&
					e.ProposedValue.ToString() != String.Empty &&
					!e.ProposedValue.Equals( e.Row[ e.Column ] ) &&
					this.OkToValidate( e.Row.Table ) )
				{
					GovernmentFieldValidation gvf = new GovernmentFieldValidation();
					if( !gvf.IsValidSin( e.ProposedValue.ToString() ) )
					{
						// Only one pending warning is held at a time. A later failing change
						// replaces it before it is posted.
						this._warning = new RowColumnException( e.Row, e.Column.ColumnName,
							gvf.ErrorInfo, DataRowAction.Nothing, RowColumnException.MessageType.Warning );
					}
				}
			}
		}

		/// <summary>
		/// Simple handler to post a message if we think there is an invalid SIN number and have posted a warning
		/// message when the cell was entered.
		/// </summary>
		/// <param name="sender">The object that sent the event.  Ignored.</param>
		/// <param name="e">Event args that contains the column that changed.</param>
		private void dt_ColumnChanged( object sender, DataColumnChangeEventArgs e )
		{
			// The column name must match, so a warning is posted only for the column it was raised
			// on, and then it is cleared.
			if( this._warning != null && this._warning.BadColumnName == e.Column.ColumnName )
			{
				this.workingSet.MessageBoard( WorkingSetScope.Local ).SendMessage(
					new MessageTypeDescriptor("Warning").Xml, this._warning );
				// Reset the warning so we know we are ok.
				this._warning = null;
			}
		}

		/// <summary>
		/// Verifies whether or not we are in Undo mode
		/// and therefore need to not perform any validation.
		/// </summary>
		/// <param name="dt">The DataTable that contains the columns we are interested in.  The DataTable is sent
		/// with the message that asks whether an undo is being performed.</param>
		/// <returns>True if it is ok to perform the validation. Otherwise, false.</returns>
		private bool OkToValidate( DataTable dt )
		{
			WorkingSet ws = new WorkingSet();
			MessageTypeDescriptor msg = new MessageTypeDescriptor( "IsPerformingUndo" );
			string undoResponseXml = ws.MessageBoard( WorkingSetScope.Local ).SendMessage( msg.Xml, dt );
			MessageResponseCollection undoResponses = new MessageResponseCollection( undoResponseXml );
			bool bOkToValidate = true;
			if( undoResponses.SuccessCount > 0 )
			{
				foreach( ISuccessResponse response in undoResponses.Successes )
				{
					// Responders without an IsPerformingUndo value leave the current result as it
					// is. The first one that reports an undo stops the loop and turns validation
					// off.
					IReturnParam bPerformingUndo = response.ReturnParams.Find( "IsPerformingUndo" );
					if( bPerformingUndo != null )
					{
						bOkToValidate = !XmlConvert.ToBoolean( bPerformingUndo.Value );
					}

					if( !bOkToValidate )
						break;
				}
			}

			return bOkToValidate;
		}

		/// <summary>
		/// The name of the DataSet that contains the DataTable that has the Social Insurance Number information.
		/// This is not a required property; when it is not specified the DataTable is looked up
		/// directly in the WorkingSet.
		/// </summary>
		public string DataSetName
		{
			get
			{
				return this._dataSetName;
			}
			set
			{
				this._dataSetName = value;
			}
		}

		/// <summary>
		/// The name of the DataTable that has the data.
		/// </summary>
		public string DataTableName
		{
			get
			{
				return this._dataTableName;
			}
			set
			{
				this._dataTableName = value;
			}
		}

		/// <summary>
		/// The StringCollection that contains a list of DataColumns that hold the name of Social Insurance
		/// Number data.  There can be more than one SIN in the DataTable, and we need to keep track of them all.
		/// </summary>
		public StringCollection SocialInsuranceNumberColumns
		{
			get
			{
				return this._sinColumns;
			}
		}
	}
}
