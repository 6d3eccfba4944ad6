/*
 * Each type only forwards its message, and in two cases an inner exception, to the base
 * constructor, so the types differ only in name and can be told apart in catch clauses.
 */
using System;

namespace Sage.Data.CRE
{
	// The provider's and the xSQL compiler's exceptions; all are DataBridgeBaseExceptions, which log
	// themselves.

	public class tsDbConnectionException : DataBridgeBaseException
	{
		public tsDbConnectionException(string message) : base(message) {}
		/// <summary>
		/// Only this type and FilterBuilderException also take an inner exception; the other types
		/// take a message alone.
		/// </summary>
		public tsDbConnectionException(string message, Exception inner) : base(message, inner) {}
	}

	public class tsDbCommandException : DataBridgeBaseException
	{
		public tsDbCommandException(string message) : base(message) {}
	}

	public class tsDataReaderException : DataBridgeBaseException
	{
		public tsDataReaderException(string message) : base(message) {}
	}

	public class xSQLParserException : DataBridgeBaseException
	{
		public xSQLParserException(string message) : base(message) {}
	}

	public class xSQLCompilerException : DataBridgeBaseException
	{
		public xSQLCompilerException(string message) : base(message) {}
	}

	public class xSQLCodeGeneratorException : DataBridgeBaseException
	{
		public xSQLCodeGeneratorException(string message) : base(message) {}
	}

	public class FilterBuilderException : DataBridgeBaseException
	{
		public FilterBuilderException(string message) : base(message) {}
		/// <summary>
		/// CheckRNF uses the message-only form and puts the conversion error's text into the
		/// message instead of passing it as inner.
		/// </summary>
		public FilterBuilderException(string message, Exception inner) : base(message, inner) {}
	}

	public class SystemStoredProcedureException : DataBridgeBaseException
	{
		public SystemStoredProcedureException(string message) : base(message) {}
	}
}
