/*
 * Replaces semicolons and equals signs in a path with the markers "<semi-colon>" and "<equal>" so
 * it can sit inside a connection string, and DescapePath reverses both replacements.
 */
namespace Sage.Data.CRE
{
	using System;

	public class ConnectionStringPathEscapeTool
	{

		const string escaped_semi_colon = "<semi-colon>";
		const string semi_colon = ";";

		const string escaped_equal = "<equal>";
		const string equal = "=";

		public static string EscapePath (string path)
		{
			path = path.Replace (semi_colon, escaped_semi_colon);
			path = path.Replace (equal, escaped_equal);

			return path;
		}

		public static string DescapePath (string path)
		{
			path = path.Replace (escaped_semi_colon, semi_colon);
			path = path.Replace (escaped_equal, equal);

			return path;
		}

	}
}
