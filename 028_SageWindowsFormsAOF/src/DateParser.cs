using System;
using System.Collections.Generic;
using System.Globalization;
using System.Threading;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Specialized;


namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Summary description for DateParser.
	/// </summary>
	public class DateParser
	{
		#region private
		/// <summary>
		/// Format arrays are built once per culture and stored under the culture object.
		/// </summary>
		private static Hashtable _alternateDateFormats = new Hashtable();
		private const string _dateSeparators = "/-";

		private static string[] GetDateFormatArray()
		{
			// See if formats for the current locale have already been generated
			if (!_alternateDateFormats.Contains(Thread.CurrentThread.CurrentCulture))
			{
				string sequencedDateSegmentsString = GetSequencedDateSegments();

				// Create a StringCollection for holding the date formats

				StringCollection formats = new StringCollection();


				// Generate all the date formats given the various date separator characters


				// Handle the date separator characters
				for (int i = 0; i < _dateSeparators.Length; i++)
				{
					// For the order "Mdy" with "/", this adds "MM/dd/yy", "MM/dd/yyyy", "MM/yy"
					// and "MM/yyyy".
					string dateSeparator = _dateSeparators[i].ToString();

					// 2 digit years and days included
					formats.Add(MakeShortDateFormat(sequencedDateSegmentsString, 2, true, dateSeparator));

					// 4 digit years and days included
					formats.Add(MakeShortDateFormat(sequencedDateSegmentsString, 4, true, dateSeparator));

					// 2 digit years and no days included
					formats.Add(MakeShortDateFormat(sequencedDateSegmentsString, 2, false, dateSeparator));

					// 4 digit years and no days included
					formats.Add(MakeShortDateFormat(sequencedDateSegmentsString, 4, false, dateSeparator));

				}

				// These have no separator, so input such as "123124" matches "MMddyy".
				formats.Add(MakeShortDateFormat(sequencedDateSegmentsString, 2, true, ""));

				// 4 digit years and days included
				formats.Add(MakeShortDateFormat(sequencedDateSegmentsString, 4, true, ""));

				// 2 digit years and no days included
				formats.Add(MakeShortDateFormat(sequencedDateSegmentsString, 2, false, ""));

				// 4 digit years and no days included
				formats.Add(MakeShortDateFormat(sequencedDateSegmentsString, 4, false, ""));

				// All formats added to collection now convert to array
				string[] dateFormats = new string[formats.Count];
				formats.CopyTo(dateFormats, 0);

				// Add date format array for current locale to hash table
				_alternateDateFormats.Add(Thread.CurrentThread.CurrentCulture, dateFormats);
			}

			// This reads the entry for the current culture, whether it was just added or built
			// earlier.
			return (string[])_alternateDateFormats[Thread.CurrentThread.CurrentCulture];
		}


		// 
		// Get the short date format as separated by the various date separator characters
		// in the correct sequence according to the current culture
		// For EN-US this would be M,D,Y
		// For EN-GB this would be D,M,Y
		//
		private static string GetSequencedDateSegments()
		{
			// Get info for the current culture locale
			DateTimeFormatInfo dateInfo = Thread.CurrentThread.CurrentCulture.DateTimeFormat;

			string dateSegmentsString = "";

			// If the culture has no date separator, the result is empty, and every generated
			// format is then empty too.
			if (dateInfo.DateSeparator.Length > 0)
			{
				//Split the string
				string[] dateSegmentsArray = dateInfo.ShortDatePattern.Split(dateInfo.DateSeparator[0]);

				foreach (string dateSegment in dateSegmentsArray)
				{
					// Empty pieces are skipped, so doubled separators add no segment.
					if (dateSegment.Length > 0)
					{
						// Use first character of the segment and concatenate
						dateSegmentsString += dateSegment[0];
					}
				}
			}

			return dateSegmentsString;
		}


		//
		// Create date format string that can be used with the DateTime object
		//
		private static string MakeShortDateFormat(string sequencedDateSegments, int numYearDigits, bool bIncludeDays, string separator)
		{
			string dateFormat = "";
			for (int i = 0; i < sequencedDateSegments.Length; i++)
			{
				switch (sequencedDateSegments[i])
				{
					case 'M':
					case 'm':
						// A separator goes only between segments, never before the first one.
						if (dateFormat.Length > 0)
						{
							dateFormat += separator;
						}
						dateFormat += "MM";
						break;

					case 'D':
					case 'd':
						// Without days, only month and year remain, as in "MM/yyyy".
						if (bIncludeDays)
						{
							if (dateFormat.Length > 0)
							{
								dateFormat += separator;
							}
							dateFormat += "dd";
						}
						break;

					case 'Y':
					case 'y':
						if (dateFormat.Length > 0)
						{
							dateFormat += separator;
						}
						// A digit count other than 2 or 4 adds the separator but no year pattern.
						switch (numYearDigits)
						{
							case 2:
								dateFormat += "yy";
								break;

							case 4:
								dateFormat += "yyyy";
								break;

							default:
								break;
						}
						break;

					// Letters other than M, D and Y in the order string are ignored.
					default:
						break;
				}
			}

			return dateFormat;
		}


		#endregion


		#region Public Interface
		public static DateTime Parse(string text)
		{
			// DateTime.MinValue is returned when both attempts fail.
			DateTime dt = DateTime.MinValue;

			try
			{
                // A null provider means the current culture's rules are used.
                dt = DateTime.Parse(text, null, DateTimeStyles.AllowWhiteSpaces);
			}
			catch
			{
				// Failed on parse with agreement to culture specific format. Attempt to parse
				// using the more flexible format specifiers
				try
				{
                    // ParseExact accepts the text if any format matches. Otherwise it throws, and
                    // dt keeps MinValue.
                    dt = DateTime.ParseExact(text, GetDateFormatArray(), null, DateTimeStyles.AllowWhiteSpaces);
				}
				catch
				{}
			}
						
			return dt;
		}
		#endregion
	}
}
