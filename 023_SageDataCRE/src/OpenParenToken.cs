/*
 * Parenthesis tokens for an expression parser: each renders fixed padded text, ignores assignments
 * to Text, returns a fresh instance from Copy, and in Parse removes its own character from the
 * front.
 */
namespace Sage.Data.CRE
{
    using System;

    public class OpenParenToken : IToken
    {
        public string Text
        {
            get
            {
                return " ( ";
            }
            set
            {
            }
        }

        public string Parse(string expression)
        {
            // Leading spaces are dropped only when the parenthesis is found, so "  (a" gives "a"
            // while "  a" comes back unchanged; an empty or all-space expression throws
            // IndexOutOfRangeException.
            string trimmedExpression = expression.TrimStart(new char[] { ' ' });

            if (trimmedExpression[0] == '(')
            {
                expression = trimmedExpression;
                expression = expression.Substring(1, expression.Length - 1);
            }

            return expression;
        }

        public IToken Copy()
        {
            return new OpenParenToken();
        }
    }

    public class CloseParenToken : IToken
    {
        public string Text
        {
            get
            {
                return " ) ";
            }
            set
            {
            }
        }

        public string Parse(string expression)
        {
            // Same rule as OpenParenToken.Parse, for ')'.
            string trimmedExpression = expression.TrimStart(new char[] { ' ' });

            if (trimmedExpression[0] == ')')
            {
                expression = trimmedExpression;
                expression = expression.Substring(1, expression.Length - 1);
            }

            return expression;
        }

        public IToken Copy()
        {
            return new CloseParenToken();
        }
    }
}
