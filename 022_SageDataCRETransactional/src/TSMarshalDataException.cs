/*
 * A DataException that also carries a short status code, an error code, the operation and its
 * context, read back through getter methods; only the status code can be changed after
 * construction.
 */
namespace Sage.Data.CRE.Transactional
{
	public class TSMarshalDataException : System.Data.DataException
	{
		protected short statusCode;
		protected tsErrorCodes errorCode;
		protected string operation;
		protected string context;
		/// <summary>
		/// The reason becomes the exception message.
		/// </summary>
		public TSMarshalDataException(short status, string operation, string reason, string context, tsErrorCodes code) : base(reason)
		{
			this.statusCode = status;
			this.errorCode = code;
			this.context = context;
			this.operation = operation;
		}

		public TSMarshalDataException()
		{
		}

		public void SetStatusCode(short status)
		{
			this.statusCode = status;
		}

		public short GetStatusCode()
		{
			return this.statusCode;
		}

		public tsErrorCodes GetErrorCode()
		{
			return this.errorCode;
		}

		public string GetContext()
		{
			return this.context;
		}

		public string GetOperation()
		{
			return this.operation;
		}
	}
}
