using System;
using System.Text.RegularExpressions;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Class to assist in replacing data tokens in text with actual data strings
	/// </summary>
	public class FieldReplacementService
	{
		/// <summary>
		/// Pre is greedy, so each match takes the rightmost #Field# pair. In "a #X# b #Y#", Field
		/// is Y, and X is handled on the next pass.
		/// </summary>
		private const string TokenRegexPattern = @"(?<Pre>.*)\#(?<Field>.+)\#(?<Post>.*)";
		private static readonly Regex TokenRegex = new Regex(TokenRegexPattern, RegexOptions.ExplicitCapture | RegexOptions.Compiled);

		/// <summary>
		/// Popped last-in-first-out, and tokens are filled right to left. So for {"1","2"} on "#A#
		/// #B#", B gets "2" and A gets "1", which keeps array order.
		/// </summary>
		private System.Collections.Stack _replacementStrings = new System.Collections.Stack(5);

		/// <summary>
		/// Initializes a new instance of the <see cref="FieldReplacementService"/> class.
		/// </summary>
		public FieldReplacementService()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="FieldReplacementService"/> class.
		/// </summary>
		/// <param name="replacementStrings">The replacement strings.</param>
		public FieldReplacementService(System.Collections.Stack replacementStrings)
		{
			// Enumerating a Stack goes from top to bottom, so pushing each item again reverses the
			// order of the given stack.
			foreach(object replString in replacementStrings)
			{
				this._replacementStrings.Push(replString);
			}
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="FieldReplacementService"/> class.
		/// </summary>
		/// <param name="replacementStrings">The replacement strings.</param>
		public FieldReplacementService(string[] replacementStrings)
		{
			foreach(string replString in replacementStrings)
			{
				this._replacementStrings.Push(replString);
			}
		}

		/// <summary>
		/// Adds the replacement.
		/// </summary>
		/// <param name="replString">The repl string.</param>
		public void AddReplacement(string replString)
		{
			_replacementStrings.Push(replString);
		}

		/// <summary>
		/// Replaces the token in the source text with the actual data string
		/// </summary>
		/// <param name="input">The input.</param>
		/// <returns></returns>
		public string ReplaceFields(string input)
		{
			Match m = TokenRegex.Match(input);

			// Text with no #...# pair is returned unchanged.
			if(! m.Success)
			{
				return input;
			}

			string workingString = input;
			// Each pass fills one token and then rescans the result. A value that itself holds a
			// #...# pair is treated as a token too.
			while (m.Success && _replacementStrings.Count > 0)
			{
				try 
				{
					workingString = DescriptionForTokenMatch(m);
				}
				catch (System.ArgumentException aEx)
				{
					System.Diagnostics.Trace.Write("exception replacing field: ");
					System.Diagnostics.Trace.WriteLine(aEx.Message);
				}

				// If the replacement threw, workingString is unchanged from the last pass, so the
				// same match is found again.
				m = TokenRegex.Match(workingString);
			}
			return workingString;
		}

		/// <summary>
		/// Determines or retrieves the description for token match.
		/// </summary>
		/// <param name="match">The match.</param>
		/// <returns></returns>
		private string DescriptionForTokenMatch(Match match)
		{
			string pre = match.Groups["Pre"].Value;
			string post = match.Groups["Post"].Value;
			string dbField = match.Groups["Field"].Value;
			
			// The Field name is not used. Values are taken purely by position from the stack.
			string value = (string)_replacementStrings.Pop();

			return String.Format("{0}{1}{2}", pre, value, post);
		}
	}
}
