/*
 * Formats 7- or 10-digit phone numbers into dashed or parenthesized form, unless the current
 * culture's LCID, read at construction, equals the Australia value.
 */
using System;
using System.Text;
using System.Globalization;

namespace Sage.Business.CRE
{
    /// <summary>
    /// Summary description for PhoneFormatter.
    /// </summary>
    internal class PhoneFormatter : StringFormatter
    {
        private readonly int Australia = 3081;
        private int _countryCode = 0;

        internal PhoneFormatter() 
        {
            CultureInfo thisCulture = System.Globalization.CultureInfo.CurrentCulture;
            _countryCode = thisCulture.LCID;
        }

        /// <summary>
        /// Length counts every character, not just digits, so "555 1234" (8 characters) is not
        /// formatted.
        /// </summary>
        internal override bool ShouldFormat(string s)
        {
            return ((s.Length == 7 || s.Length == 10) && (_countryCode != Australia));
        }

        internal override string Format(string phone)
        {
            StringBuilder sb = new StringBuilder();
            char[] phoneChars = phone.ToCharArray();

            foreach (char c in phoneChars)
            {
                if (Char.IsDigit(c))
                {
                    sb.Append(c);
                }
            }

            // Only digits are kept, so a direct call with "555.1234" gives seven digits and
            // returns "555-1234".
            if (sb.Length == 7)
            {
                sb.Insert(3, "-");
            }
            else if (sb.Length == 10)
            {
                // Inserts run right to left so earlier positions stay valid: "5551234567" becomes
                // "555123-4567", then "555)123-4567", then "(555)123-4567".
                sb.Insert(6, "-");
                sb.Insert(3, ")");
                sb.Insert(0, "(");
            }
            else
            {
                // If the string is not 7 or 10 characters, it is an invalid phone number.
                // leave it the way it is.
                sb = new StringBuilder(phone);
            }

            return sb.ToString();
        }
    }
}
