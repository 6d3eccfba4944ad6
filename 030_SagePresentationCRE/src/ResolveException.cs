using System;

namespace Sage.Presentation.CRE
{
	/// <summary>
	/// Base class for resolver exceptions.
	/// </summary>
	public class ResolveException : ApplicationException
	{
		private TableSetResolver resolver;

		/// <summary>
		/// The inner exception comes from resolver.ResolvedException, so a null resolver fails here
		/// before the message is used.
		/// </summary>
		protected ResolveException(string message, TableSetResolver resolver)
			: base(message, resolver.ResolvedException)
		{
			this.resolver = resolver;
		}

		/// <summary>
		/// Lets validation failures carry the exception thrown during the check rather than the
		/// resolver's own resolve exception.
		/// </summary>
		protected ResolveException(string message, Exception innerException, TableSetResolver resolver)
			: base(message, innerException)
		{
			this.resolver = resolver;
		}

		/// <summary>
		/// Gets the resolver causing the exception.
		/// </summary>
		public TableSetResolver Resolver
		{
			get { return resolver; }
		}
	}

	/// <summary>
	/// Exception for resolving errors.
	/// </summary>
	public class ResolveErrorException : ResolveException
	{
		private static string FormatMessage(TableSetResolver resolver)
		{
			// Prefers the inner exception's message because it usually names the underlying cause;
			// this needs ResolvedException to be set, which the Error status path relies on.
			return string.Format("An error occurred resolving file for {0}: {1}", resolver.Dictionary, resolver.ResolvedException.InnerException == null ? resolver.ResolvedException.Message : resolver.ResolvedException.InnerException.Message);
		}

		public ResolveErrorException(TableSetResolver resolver)
			: base(FormatMessage(resolver), resolver)
		{
		}
	}

	/// <summary>
	/// Exception for when no tableset is available.
	/// </summary>
	public class TableSetNotAvailableException : ResolveException
	{
		private static string FormatMessage(TableSetResolver resolver)
		{
			return string.Format("No files available for {0}.", resolver.Dictionary);
		}

		public TableSetNotAvailableException(TableSetResolver resolver)
			: base(FormatMessage(resolver), resolver)
		{
		}
	}

	/// <summary>
	/// Exception for a general resolver exception.
	/// </summary>
	public class ResolveGeneralException : ResolveException
	{
		/// <summary>
		/// The caller supplies the whole message; the inner exception is still taken from the
		/// resolver.
		/// </summary>
		public ResolveGeneralException(TableSetResolver resolver, string message)
			: base(message, resolver)
		{
		}
	}

	/// <summary>
	/// Exception for a general resolver exception.
	/// </summary>
	public class ResolveValidationException : ResolveException
	{
		public ResolveValidationException(string message, Exception innerException, TableSetResolver resolver)
			: base(message, innerException, resolver)
		{
		}
	}

	/// <summary>
	/// Exception for resolver cancellations.
	/// </summary>
	public class ResolveCancelException : ApplicationException
	{
		/// <summary>
		/// Carries no resolver, since a cancel applies to the whole run rather than one table set.
		/// </summary>
		public ResolveCancelException()
			: base("Resolve was cancelled.")
		{
		}
	}
}
