using System;
using System.Diagnostics;
using System.Text;
using System.Text.RegularExpressions;
using System.Collections;

using Sage.Data.CRE;

namespace Sage.Business.CRE
{
    /// <summary>
    /// Summary description for FormatParser.
    /// </summary>
    internal sealed class FormatParser
    {
        private FormatReaderWriter _readerWriter = null;
        private FormatterImpl _formatter = null;
        private ConnectionManager _connectionManager = null;

		/// <summary>
		/// A token looks like [field.section modifiers], for example "[12.3PI]" gives field 12,
		/// section 3 and modifiers "PI". The section may be empty, which parses as 0.
		/// </summary>
		private static readonly Regex TokenRegex =
		new Regex(@"\[(?<Field>\d+)\.?(?<Section>\d*)(?<Modifiers>[PAULIF]*)\]", RegexOptions.Compiled | RegexOptions.ExplicitCapture);

        internal FormatParser()
        {
            _connectionManager = new ConnectionManager();
            _readerWriter = new FormatReaderWriter(_connectionManager, true);
        }

        internal FormatParser(
            string dataPath, 
            string userId, 
            string password
            ) 
        {
            _connectionManager = new ConnectionManager(dataPath, userId, password);
            _readerWriter = new FormatReaderWriter(_connectionManager, false);
        }

        internal FormatParser(
            AccountingConnectionInfo connectionInfo
            )
        {
            _connectionManager = new ConnectionManager(connectionInfo);
            _readerWriter = new FormatReaderWriter(_connectionManager, false);
        }

        private static readonly string DefaultParser = "DefaultParser";
        /// <summary>
        /// This is a process-wide cache keyed by "DefaultParser", "path:user" or the connection
        /// info object. Hashtable reads are safe alongside a single writer, but creating parsers
        /// concurrently may build duplicates.
        /// </summary>
        private static Hashtable _parsers = new Hashtable();

        internal static FormatParser GetParser(bool refresh)
        {
            FormatParser parser = null;
            
            if (!refresh) parser = (FormatParser) _parsers[DefaultParser];

            if (parser == null)
            {
                parser = new FormatParser();
                _parsers[DefaultParser] = parser;
            }

            return parser;
        }

        internal static FormatParser GetParser(
            string dataPath, 
            string userId, 
            string password, 
            bool refresh)
        {
            // The password is not part of the key, so a second call with the same path and user
            // reuses the first parser regardless of password.
            string key = string.Format("{0}:{1}", dataPath, userId);
            FormatParser parser = null;

            if (!refresh) parser = (FormatParser) _parsers[key];

            if (parser == null)
            {
                parser = new FormatParser(dataPath, userId, password);
                _parsers[key] = parser;
            }

            return parser;
        }

        internal static FormatParser GetParser(
            AccountingConnectionInfo connectionInfo,
            bool refresh)
        {
            FormatParser parser = null;

            // Keyed by object reference unless AccountingConnectionInfo overrides equality.
            if (!refresh) parser = (FormatParser)_parsers[connectionInfo];

            if (parser == null)
            {
                parser = new FormatParser(connectionInfo);
                _parsers[connectionInfo] = parser;
            }

            return parser;
        }


        #region Public Members

        /// <summary>
        /// Reader and Writer return the same instance.
        /// </summary>
        internal FormatReaderWriter Reader
        {
            get { return _readerWriter; }
        }

        internal FormatReaderWriter Writer
        {
            get { return _readerWriter; }
        }

        internal FormatterImpl Formatter
        {
            get
            {
                if (_formatter == null)
                {
                    _formatter = new FormatterImpl(_connectionManager, _readerWriter);
                }

                return _formatter;
            }
        }

        internal SectionImpl Section
        {
            get
            {
                return  _readerWriter.Section;
            }
        }

        /// <summary>
        /// Replaces any % which starts a token with a token delimited by the brackets instead.
        /// </summary>
        /// <param name="text">The text to search through</param>
        /// <returns>Any tokens found with brackets</returns>
        internal string ReplacePercentsWithDelims(string text)
        {
            //Cheap check to make sure if there is a % then we have a token that we'll convert
            for (int firstPercent = text.IndexOf('%', 0); 
                firstPercent != -1; 
                firstPercent = text.IndexOf('%', firstPercent+1))
            {
                String tempString = text.Substring(firstPercent, 
                    (text.IndexOf(" ", firstPercent) != -1) ? 
                    text.IndexOf(" ", firstPercent) - firstPercent : 
                    text.Length - firstPercent);
            
                if (tempString.Length > 1)
                {
                    // Only this occurrence of the token is bracketed. The
                    // following Remove then deletes the '%' just after the inserted '['.
                    text = text.Remove(firstPercent, tempString.Length).Insert(firstPercent, String.Format("[{0}]", tempString));
                    //remove the %
                    text = text.Remove(firstPercent+1, 1);
                }
            }   
            
            return text;
        }

        /// <summary>
        /// Replaces all desctriptions in input with their corresponding values.
        /// </summary>
        /// <param name="input">The input to parse.</param>
        /// <returns>Input with description tokens replaced.</returns>
        internal string ReplaceDescriptions(string input)
        {
            // Text between tokens is copied verbatim. A token whose lookup throws
            // ArgumentException is written back unchanged, so one bad token does not lose the
            // rest.
            MatchCollection matches = TokenRegex.Matches(input);

            if (matches.Count == 0) return input;

            // Doubling the length is only an initial capacity; the builder grows if the expansions
            // are longer.
            StringBuilder output = new StringBuilder(input.Length * 2); // should be big enough for us
            int lastEndIndex = 0;

            foreach (Match match in matches)
            {
                output.Append(input, lastEndIndex, match.Index - lastEndIndex);

                try
                {
                    output.Append(DescriptionForTokenMatch(match));
                }
                catch (ArgumentException e)
                {
                    // something went wrong - a token with index 0 or some bad token
                    // put the old text back
                    Trace.Write("exception replacing description: ");
                    Trace.WriteLine(e.Message);
                    output.Append(input, match.Index, match.Length);
                }

                lastEndIndex = match.Index + match.Length;
            }
            // Copies any text after the last token.
            output.Append(input, lastEndIndex, input.Length - lastEndIndex);

            return output.ToString();
        }

        #endregion Public Members

        #region Internal Members

        /// <summary>
        /// Gets the description associated with a token.
        /// </summary>
        /// <param name="field">The token field.</param>
        /// <param name="section">The token section.</param>
        /// <param name="modifiers">The string modifiers to apply.</param>
        /// <returns>The description.</returns>
        internal string Description(int field, int section, string modifiers)
        {
            string desc = _readerWriter.Description(field, section);
            return ModifyString(desc, modifiers);
        }

        /// <summary>
        /// Parses a string for a description token.
        /// </summary>
        /// <param name="input">The input to parse.</param>
        /// <param name="field">Filled with the token's field parameter or zero.</param>
        /// <param name="section">Filled with the token's section parameter or zero.</param>
        internal void Parse(string input, out int field, out int section)
        {
            Match match = TokenMatch(input);
            ParseTokenMatch(match, out field, out section);
        }

        /// <summary>
        /// Parses a string for a description token.
        /// </summary>
        /// <param name="input">The input to parse.</param>
        /// <returns>The RegEx.Match for the input string.</returns>
        internal static Match TokenMatch(string input)
        {
            return TokenRegex.Match(input);
        }

        #endregion Internal Members

        #region Private Members

        /// <summary>
        /// Returns the description for the given token match, modified accordingly.
        /// </summary>
        /// <param name="match">The token match.</param>
        /// <returns>The description token, fully expanded.</returns>
        private string DescriptionForTokenMatch(Match match)
        {
            int field, section;
            string modifiers;

            ParseTokenMatch(match, out field, out section, out modifiers);

            return Description(field, section, modifiers);
        }

        /// <summary>
        /// Parses a string for a description token.
        /// </summary>
        /// <param name="input">The input to parse.</param>
        /// <param name="field">Filled with the token's field parameter or zero.</param>
        /// <param name="section">Filled with the token's section parameter or zero.</param>
        /// <param name="modifiers">Filled with the token's modifiers or an empty string.</param>
        private static void Parse(string input, out int field, out int section, out string modifiers)
        {
            Match match = TokenMatch(input);
            ParseTokenMatch(match, out field, out section, out modifiers);
        }

        /// <summary>
        /// Parse the specified token for the field and section of a description.
        /// </summary>
        /// <param name="match">The token</param>
        /// <param name="field">out: The field number or 0</param>
        /// <param name="section">out: The section number or 0</param>
        private static void ParseTokenMatch(Match match, out int field, out int section) {
            field   = ParseInt(match.Groups["Field"].Value);
            section = ParseInt(match.Groups["Section"].Value);
        }

        /// <summary>
        /// Parse the specified token for the field, section, and modifiers of a description.
        /// </summary>
        /// <param name="match">The token</param>
        /// <param name="field">out: The field number or 0</param>
        /// <param name="section">out: The section number or 0</param>
        /// <param name="modifiers">out: The string modifiers or and empty string</param>
        private static void ParseTokenMatch(Match match, out int field, out int section, out string modifiers)
        {
            ParseTokenMatch(match, out field, out section);
            modifiers = match.Groups["Modifiers"].Value;
        }

        /// <summary>
        /// Returns the integer value of the string parameter.
        /// </summary>
        /// <param name="input">The string to parse.</param>
        /// <returns>The string's integer value.</returns>
        private static int ParseInt(string input)
        {
            // An empty Section group yields 0. Field always holds digits, but values too large for
            // an int make int.Parse throw OverflowException, which the ArgumentException handler
            // does not catch.
            if (input == null || input == string.Empty) return 0;
            else return int.Parse(input);
        }

        /// <summary>
        /// Returns the plural of the given description according to these rules:
        ///   1. If last letter is 's' and the letter before it is not 'e' or 'c', add "es".
        ///   2. else, if last letter is 'x' or 'z', or the word ends in "ch" or "sh", add "es".
        ///   3. else, if 'y' is the last letter and the letter before it isn't 'a', 'e', 'i', 'o' or 'u', change it to 'i' and add "es".
        ///   4. else, if the last three letters are "man", change them to "men".
        ///   5. else, if the string is not empty, add 's'.
        ///   </summary>
        /// <param name="input">The string to modify.</param>
        /// <returns>The pluralized string.</returns>
        private static string Pluralize(string input)
        {
            // '?' marks a missing position, so short inputs fail every letter test. An empty input
            // is returned unchanged.
            char letter1 = '?';
            char letter2 = '?';
            char letter3 = '?';
            int len = input.Length;

            if (len > 0)
            {
                letter1 = input[len - 1];

                if (len > 1)
                {
                    letter2 = input[len - 2];

                    if (len > 2)
                    {
                        letter3 = input[len - 3];
                    }
                }
            }

            StringBuilder buf = new StringBuilder(input);

            // For example, "bus" becomes "buses", but "case" keeps to the last rule and becomes
            // "cases".
            if ((letter1 == 's') && (letter2 != 'e') && (letter2 != 'c'))
            {
                buf.Append("es");
            }
            else if ((letter1 == 'x') || (letter1 == 'z') || ((letter1 == 'h') && ((letter2 == 'c') || (letter2 == 's'))))
            {
                buf.Append("es");
            }
            else if (letter1 == 'y' && letter2 != 'a' && letter2 != 'e' && letter2 != 'i' && letter2 != 'o' && letter2 != 'u' && letter3 != ' ')
            {
                buf[buf.Length - 1] = 'i';
                buf.Append("es");
            }
            else if (len > 2 && input.Substring(len - 3, 3).ToLower() == "man")
            {
                buf[buf.Length - 2] = 'e';
            }
            else if (letter1 != '?')
            {
                buf.Append("s");
            }

            return buf.ToString();
        }

        /// <summary>
        /// Modifies the string such that the first character and the first letter
        /// after each separator will be capitalized.
        /// </summary>
        /// <param name="input">The string to modify.</param>
        /// <returns>The modified string.</returns>
        private static string InitialCaps(string input)
        {
            if (input.Length == 0) return input;

            StringBuilder buf = new StringBuilder(input.Length);
            buf.Append(Char.ToUpper(input[0]));

            for (int i = 1; i < input.Length; ++i)
            {
                // Only characters after Unicode separators such as spaces are capitalised; letters
                // after hyphens or punctuation are not. Other characters are left as they are, not
                // lowered.
                if (Char.IsSeparator(input, i - 1) && Char.IsLetter(input, i))
                    buf.Append(Char.ToUpper(input[i]));

                else
                    buf.Append(input[i]);
            }

            return buf.ToString();
        }

        /// <summary>
        /// Modifies the string such that the first letter in the string will be
        /// capitalized.
        /// </summary>
        /// <param name="input">The string to modify.</param>
        /// <returns>The modified string.</returns>
        private static string FirstCaps(string input)
        {
            // Capitalises the first letter, skipping leading digits or symbols; for example, "3rd
            // floor" becomes "3Rd floor".
            StringBuilder buf = new StringBuilder(input);

            for (int i = 0; i < input.Length; ++i)
            {
                if (Char.IsLetter(input, i))
                {
                    buf[i] = Char.ToUpper(input[i]);
                    break;
                }
            }

            return buf.ToString();
        }

        #endregion

		/// <summary>
		/// Modifiers apply left to right, so order matters: "PU" plurals then uppercases, while
		/// "UP" on "BOX" gives "BOXes". 'A' and 'U' both uppercase.
		/// </summary>
		internal static string ModifyString(string input, string modifiers)
		{
			string result = input;

			foreach (char c in modifiers)
			{
				switch (c)
				{
					case 'P':
						result = Pluralize(result);
						break;
					case 'A':
					case 'U':
						result = result.ToUpper();
						break;
					case 'L':
						result = result.ToLower();
						break;
					case 'I':
						result = InitialCaps(result);
						break;
					case 'F':
						result = FirstCaps(result);
						break;
				}
			}

			return result;
		}
	}
}
