namespace Sage.Data.CRE
{
	using System;
	using System.Collections;
	using System.Text;

	/// <summary>
	/// One token of a filter string. Parse consumes the token from the front of the expression
	/// and returns the rest, or returns the expression unchanged when it does not start with this
	/// token. Copy gives a fresh token of the same kind.
	/// </summary>
	public interface IToken
	{
		string Text { get; set; }
		string Parse(string expression);
		IToken Copy();
	}

	/// <summary>
	/// A comparison "field op value". It runs up to the next AND/OR (or &amp;&amp;, ||) or the ")"
	/// that closes an outer group; quotes are kept whole and the parentheses inside it, as in
	/// _RLS_=(1,2), are dropped. The text is kept with one space on each side.
	/// </summary>
	public class ElementToken : IToken
	{
		private string _text = "";

		public string Text
		{
			get { return _text; }
			set { _text = " " + value.Trim() + " "; }
		}

		public string Parse(string expression)
		{
			string text = expression.TrimStart(' ');
			StringBuilder element = new StringBuilder();
			char quote = '\0';
			int depth = 0;
			int i = 0;
			for (; i < text.Length; i++)
			{
				char c = text[i];
				if (quote != '\0')
				{
					if (c == quote) quote = '\0';
				}
				else if (c == '\'' || c == '"')
				{
					quote = c;
				}
				else if (c == '(' || c == ')')
				{
					if (c == ')' && depth == 0) break;
					depth += (c == '(') ? 1 : -1;
					continue;
				}
				else if (depth == 0 && i > 0 && (text[i - 1] == ' ' || c == '&' || c == '|') && IsConnector(text.Substring(i)))
				{
					break;
				}
				element.Append(c);
			}
			if (i == 0) return expression;
			Text = element.ToString();
			return text.Substring(i);
		}

		private static bool IsConnector(string text)
		{
			return new AndToken().Parse(text) != text || new OrToken().Parse(text) != text;
		}

		public IToken Copy()
		{
			ElementToken token = new ElementToken();
			token._text = _text;
			return token;
		}
	}

	/// <summary>
	/// The connector AND (any case) or &amp;&amp;; its text is " &amp;&amp; ".
	/// </summary>
	public class AndToken : IToken
	{
		public string Text
		{
			get { return " && "; }
			set { }
		}

		public string Parse(string expression)
		{
			return ConnectorParser.Parse(expression, "AND", "&&");
		}

		public IToken Copy()
		{
			return new AndToken();
		}
	}

	/// <summary>
	/// The connector OR (any case) or ||; its text is " || ".
	/// </summary>
	public class OrToken : IToken
	{
		public string Text
		{
			get { return " || "; }
			set { }
		}

		public string Parse(string expression)
		{
			return ConnectorParser.Parse(expression, "OR", "||");
		}

		public IToken Copy()
		{
			return new OrToken();
		}
	}

	internal sealed class ConnectorParser
	{
		private ConnectorParser() {}

		/// <summary>
		/// Consumes a leading symbol, or the word when a space, "(" or the end follows it.
		/// </summary>
		public static string Parse(string expression, string word, string symbol)
		{
			string text = expression.TrimStart(' ');
			if (text.StartsWith(symbol))
			{
				return text.Substring(symbol.Length);
			}
			if (text.StartsWith(word, StringComparison.OrdinalIgnoreCase)
				&& (text.Length == word.Length || text[word.Length] == ' ' || text[word.Length] == '('))
			{
				return text.Substring(word.Length);
			}
			return expression;
		}
	}

	/// <summary>
	/// Splits a filter string into tokens (elements, AND/OR connectors, parentheses) and removes
	/// the extra parentheses: a pair around a single element and a pair around the whole filter.
	/// </summary>
	public class ParenRemover
	{
		private static IToken[] _kinds = new IToken[] { new OpenParenToken(), new CloseParenToken(), new AndToken(), new OrToken(), new ElementToken() };

		public ArrayList Process(string filter)
		{
			ArrayList tokens = new ArrayList();
			while (filter.Trim().Length > 0)
			{
				foreach (IToken kind in _kinds)
				{
					IToken token = kind.Copy();
					string rest = token.Parse(filter);
					if (rest != filter)
					{
						tokens.Add(token);
						filter = rest;
						break;
					}
				}
			}

			for (int i = 0; i < tokens.Count; i++)
			{
				if (tokens[i] is OpenParenToken)
				{
					int close = FindClose(tokens, i);
					if (close == i + 2 || (i == 0 && close == tokens.Count - 1))
					{
						tokens.RemoveAt(close);
						tokens.RemoveAt(i);
						i = -1;
					}
				}
			}
			return tokens;
		}

		private static int FindClose(ArrayList tokens, int open)
		{
			int depth = 0;
			for (int i = open; i < tokens.Count; i++)
			{
				if (tokens[i] is OpenParenToken) depth++;
				if (tokens[i] is CloseParenToken && --depth == 0) return i;
			}
			return -1;
		}
	}
}
