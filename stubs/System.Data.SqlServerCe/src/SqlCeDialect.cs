// Stand-in for SQL Server Compact's T-SQL dialect: rewrites the statements HMDARAW sends so that
// SQLite runs them, and registers the T-SQL functions SQLite lacks.
//
// Rules (string literals are never touched):
// - CONVERT(type, x) becomes CAST(x AS type). The type name keeps its length/precision; SQLite
//   reads nchar/nvarchar as text, integer as integer and numeric(p,s) as a number.
// - A numeric(p,s) column made text (the x of CONVERT to a char type, or of LEN) becomes
//   SCALED(x, s), its value with the column's s decimals, as SQL Server Compact writes it
//   (11.2 in a numeric(5,2) column is "11.20"); SQLite itself keeps no scale.
// - '+' after an operand (a name, a literal or ')') becomes '||'. The program uses '+' only to join
//   strings (codes padded with REPLICATE/substring, export lines, respid+agycd), never for
//   arithmetic; a '+' after an operator or '(' is a sign and stays.
// - A number run straight into a word ("= 6GROUP BY", as one report query is built) gets a space.
// - REPLICATE(s, n) and LEN(x) are SQLite functions registered below (LEN counts the text of x
//   without trailing blanks). SUBSTRING, LTRIM, RTRIM, UPPER, COALESCE, CASE, IN, LIKE, UNION,
//   JOIN, GROUP BY and IS NULL are the same in SQLite.
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    static class SqlCeDialect
    {
        public static string ToSqlite(string sql, IDictionary<string, int> scales)
        {
            var tokens = Tokenize(sql);
            return Translate(tokens, 0, tokens.Count, scales, false);
        }

        // The s of a declared type numeric(p,s) or decimal(p,s); -1 for any other type.
        internal static int Scale(string declaredType)
        {
            var match = Regex.Match(declaredType ?? "", @"^\s*(numeric|decimal)\s*\(\s*\d+\s*,\s*(\d+)\s*\)", RegexOptions.IgnoreCase);
            return match.Success ? int.Parse(match.Groups[2].Value, CultureInfo.InvariantCulture) : -1;
        }

        // A number with exactly the given count of decimals (11.2 with scale 2 is 11.20).
        internal static decimal ToScale(object value, int scale)
        {
            var text = Convert.ToDecimal(value, CultureInfo.InvariantCulture).ToString("F" + scale, CultureInfo.InvariantCulture);
            return decimal.Parse(text, CultureInfo.InvariantCulture);
        }

        // Tokens: a quoted literal, a run of blanks, a number, a (dotted) name, or one other character.
        static List<string> Tokenize(string sql)
        {
            var tokens = new List<string>();
            int i = 0;
            while (i < sql.Length)
            {
                int start = i;
                char c = sql[i++];
                if (c == '\'')
                {
                    // Up to the closing quote; '' inside the literal is an escaped quote.
                    while (i < sql.Length)
                    {
                        if (sql[i++] != '\'') continue;
                        if (i < sql.Length && sql[i] == '\'') i++; else break;
                    }
                }
                else if (char.IsWhiteSpace(c)) while (i < sql.Length && char.IsWhiteSpace(sql[i])) i++;
                else if (char.IsDigit(c)) while (i < sql.Length && (char.IsDigit(sql[i]) || sql[i] == '.')) i++;
                else if (IsNameChar(c)) while (i < sql.Length && (IsNameChar(sql[i]) || char.IsDigit(sql[i]) || sql[i] == '.')) i++;
                tokens.Add(sql.Substring(start, i - start));
            }
            return tokens;
        }

        // asText: the range is made text, so a numeric(p,s) column in it keeps its scale.
        static string Translate(List<string> t, int from, int to, IDictionary<string, int> scales, bool asText)
        {
            var sql = new StringBuilder();
            for (int i = from; i < to; i++)
            {
                string token = t[i];
                int open = Next(t, i, to);
                if (token.Equals("convert", StringComparison.OrdinalIgnoreCase) && open < to && t[open] == "(")
                {
                    int close = Close(t, open), comma = open + 1;
                    while (comma < close && t[comma] != ",") comma = t[comma] == "(" ? Close(t, comma) + 1 : comma + 1;
                    string type = string.Concat(t.GetRange(open + 1, comma - open - 1)).Trim();
                    bool toText = Regex.IsMatch(type, @"^n?(var)?char\b", RegexOptions.IgnoreCase);
                    sql.Append("CAST(").Append(Translate(t, comma + 1, close, scales, toText).Trim()).Append(" AS ").Append(type).Append(')');
                    i = close;
                    continue;
                }
                if (token.Equals("len", StringComparison.OrdinalIgnoreCase) && open < to && t[open] == "(")
                {
                    int close = Close(t, open);
                    sql.Append(token).Append('(').Append(Translate(t, open + 1, close, scales, true)).Append(')');
                    i = close;
                    continue;
                }
                int scale;
                if (asText && IsNameChar(token[0]) && (open >= to || t[open] != "(") && scales.TryGetValue(token.Substring(token.LastIndexOf('.') + 1), out scale))
                {
                    sql.Append("SCALED(").Append(token).Append(", ").Append(scale).Append(')');
                    continue;
                }
                if (token == "+" && EndsOperand(Previous(t, i, from))) token = "||";
                else if (IsNameChar(token[0]) && i > from && char.IsDigit(t[i - 1][0])) sql.Append(' ');
                sql.Append(token);
            }
            return sql.ToString();
        }

        static bool IsNameChar(char c) => char.IsLetter(c) || c == '_';

        static bool EndsOperand(string token) => token != null && (IsNameChar(token[0]) || char.IsDigit(token[0]) || token[0] == '\'' || token == ")");

        static int Next(List<string> t, int i, int to)
        {
            do i++; while (i < to && char.IsWhiteSpace(t[i][0]));
            return i;
        }

        static string Previous(List<string> t, int i, int from)
        {
            do i--; while (i >= from && char.IsWhiteSpace(t[i][0]));
            return i >= from ? t[i] : null;
        }

        static int Close(List<string> t, int open)
        {
            int depth = 0;
            for (int i = open; i < t.Count; i++)
            {
                if (t[i] == "(") depth++;
                else if (t[i] == ")" && --depth == 0) return i;
            }
            throw new ArgumentException("Unbalanced parentheses in SQL: " + string.Concat(t));
        }
    }

    // T-SQL functions that SQLite lacks; registered once, bound to every connection opened after.
    static class SqlCeFunctions
    {
        internal static void Register()
        {
            SqliteFunction.RegisterFunction(typeof(Replicate));
            SqliteFunction.RegisterFunction(typeof(Len));
            SqliteFunction.RegisterFunction(typeof(Scaled));
        }

        static string Text(object value) => Convert.ToString(value, CultureInfo.InvariantCulture);

        // REPLICATE(s, n): s repeated n times; NULL when an argument is NULL or n is negative.
        [SqliteFunction(Name = "REPLICATE", Arguments = 2, FuncType = FunctionType.Scalar)]
        class Replicate : SqliteFunction
        {
            public override object Invoke(object[] args)
            {
                if (args[0] is DBNull || args[1] is DBNull) return DBNull.Value;
                int count = Convert.ToInt32(args[1], CultureInfo.InvariantCulture);
                return count < 0 ? (object)DBNull.Value : new StringBuilder().Insert(0, Text(args[0]), count).ToString();
            }
        }

        // LEN(x): length of x as text, trailing blanks not counted; NULL for NULL.
        [SqliteFunction(Name = "LEN", Arguments = 1, FuncType = FunctionType.Scalar)]
        class Len : SqliteFunction
        {
            public override object Invoke(object[] args) => args[0] is DBNull ? (object)DBNull.Value : (long)Text(args[0]).TrimEnd(' ').Length;
        }

        // SCALED(x, s): the number x as text with s decimals; NULL for NULL, text as it is.
        [SqliteFunction(Name = "SCALED", Arguments = 2, FuncType = FunctionType.Scalar)]
        class Scaled : SqliteFunction
        {
            public override object Invoke(object[] args) => args[0] is DBNull || args[0] is string ? args[0]
                : Text(SqlCeDialect.ToScale(args[0], Convert.ToInt32(args[1], CultureInfo.InvariantCulture)));
        }
    }
}
