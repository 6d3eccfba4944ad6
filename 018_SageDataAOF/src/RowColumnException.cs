using System;
using System.Data;
using System.Runtime.Serialization;
using System.Collections;
using Sage.Diagnostics;


namespace Sage.Data.AOF 
{
	/// <summary>
	/// Description of the RowColumnException class.
    /// This class is used to provide a custom exception 
	/// that can be thrown from a table handler.  When it is thrown from a handler
	/// it make it possible for the framework to capture information not captured
	/// by the standard .NET exception handling mechanism.
	/// </summary>
    [Serializable]
    public class RowColumnException : Exception
	{
		public enum MessageHint
		{
			None = 0,
			Escape = 1,
			Change = 2
		}

		public enum MessageType
		{
			Warning = 0,
			Error = 1,
			Information = 2,
			OneTimeError = 3,
			Fatal = 4, Save = 5, None = 6, OperationCanceled = 7
		}

        private DataRow _row = null;
        
        private string GetFormattedError()
        {
            if (_row != null)
            {
                string errors = _row.RowError;
                if (errors.Length > 0)
                {
                    errors = errors + "\r\n";
                }
                
                ArrayList columnsInError = new  ArrayList(_row.GetColumnsInError());
                
                Hashtable columnErrors = new Hashtable();
                if (columnsInError.Count > 0)
                {
                    foreach (DataColumn errorColumn in columnsInError)
                    {
                        columnErrors.Add(errorColumn.ColumnName,_row.GetColumnError(errorColumn));
                    }
                }
				
                ArrayList errorAry = new ArrayList();
                foreach (string key in columnErrors.Keys)
                {
                    errorAry.Add(columnErrors[key]);
                }

                return errors + String.Join("\r\n", (string[])errorAry.ToArray(typeof(string)));
            }
            return ""; 
        }

        private string            _message = "";
        private string            _columnInError = "";
		private MessageType       _messageType = MessageType.Error;
		private MessageHint       _messageHint = MessageHint.Escape;
		private DataRowAction     _action = DataRowAction.Nothing;
		private int               _rowInError = 0;

		#region Constructors
        /// <summary>
        /// Construct a row column exception based on a DataRow to get the column in error and the 
        /// message to display to the user.  This will just get the first column in error from the row.
        /// </summary>
        /// <param name="row">The data row were the column had the exception.</param>
        /// <param name="action">This is the action that is being taken with the row.</param>
        public RowColumnException(DataRow row, DataRowAction action)
        {
            ArgumentValidator.ValidateNonNullReference(row, "Row", 
                                               "RowColumnException");

            _row = row;
            DataColumn[] columnsInError  = row.GetColumnsInError();
            if (columnsInError.Length > 0)
            {
                _columnInError = columnsInError[0].ColumnName;
            }

            _message = GetFormattedError();   

            Construct(row, action, _columnInError, _message, MessageType.Error, MessageHint.None); 
   

        }

        /// <summary>
        /// Construct a row column exception based on a DataRow to get the column in error and the 
        /// message to display to the user.  This will just get the first column in error from the row.
        /// </summary>
        /// <param name="row">The data row were the column had the exception.</param>
        /// <param name="action">This is the action that is being taken with the row.</param>
        /// <param name="type">The type of message to show the user.</param>
        public RowColumnException(DataRow row, DataRowAction action,MessageType type)
        {
            ArgumentValidator.ValidateNonNullReference(row, "Row", 
                                               "RowColumnException");

            _row = row;
            DataColumn[] columnsInError  = row.GetColumnsInError();
            if (columnsInError.Length > 0)
            {
                _columnInError = columnsInError[0].ColumnName;
            }

            _message = GetFormattedError();   

            Construct(row, action, _columnInError, _message, type, MessageHint.None); 
   

        }

        /// <summary>
        /// Construct a row column exception based on a datarow, the column in error
        /// and the message to display to the user.  This is useful for when a column in error
        /// has not yet been determined on the row or a custom message is needed by the user.
        /// </summary>
        /// <param name="row">The data row were the column will have the exception.</param>
        /// <param name="columnInError">This is the column in error.</param>
        /// <param name="message">This is the erroneous message to show the user.</param>
        /// <param name="action">This is the action that is being taken with the row.</param>
        public RowColumnException(DataRow row, string columnInError, string message, DataRowAction action)
        {
            Construct( row, action, columnInError, message, MessageType.Error, MessageHint.None);
        }

        /// <summary>
        /// Construct a row column exception based on a datarow, the column in error
        /// and the message to display to the user.  This is useful for when a column in error
        /// has not yet been determined on the row or a custom message is needed by the user.
        /// </summary>
        /// <param name="row">The data row were the column will have the exception.</param>
        /// <param name="columnInError">This is the column in error.</param>
        /// <param name="message">This is the erroneous message to show the user.</param>
        /// <param name="action">This is the action that is being taken with the row.</param>
        /// <param name="type">The type of message to show the user.</param>
        public RowColumnException(DataRow row,string columnInError, string message,DataRowAction action, MessageType type)
        {
            Construct( row, action, columnInError, message, type, MessageHint.None);
        }


        /// <summary>
        /// Construct a row column exception based on a datarow, the column in error
        /// and the message to display to the user.  This is useful for when a column in error
        /// has not yet been determined on the row or a custom message is needed by the user.
        /// </summary>
        /// <param name="row">The data row were the column will have the exception.</param>
        /// <param name="columnInError">This is the column in error.</param>
        /// <param name="message">This is the erroneous message to show the user.</param>
        /// <param name="action">This is the action that is being taken with the row.</param>
        /// <param name="type">The type of message to show the user.</param>
        /// <param name="hint">The hint for the message box shown to the user.</param>
        public RowColumnException(DataRow row,string columnInError, 
                string message,DataRowAction action, MessageType type, MessageHint hint)
        {
            Construct( row, action, columnInError, message, type, hint);
        }
        #endregion

        /// <summary>
		/// The Constructor used to deserialize the exception.
		/// </summary>
        private RowColumnException(SerializationInfo info, StreamingContext context) : base(info, context)
		{
            _rowInError     = info.GetInt32("RowInError");
            _message        = info.GetString("RowColumnMessage");
            _action         = (DataRowAction)info.GetValue("Action",typeof(DataRowAction));
            _columnInError  = info.GetString("BadColumnName");
            _row            = (DataRow)info.GetValue("Row",typeof(DataRow));
			_messageType    = (MessageType)info.GetValue("MessageType",typeof(MessageType));
			_messageHint    = (MessageHint)info.GetValue("MessageHint",typeof(MessageHint));
		}

		/// <summary>
		/// This constructor is employed by all other constructors.
		/// </summary>
		/// <param name="row">The data row in error.</param>
		/// <param name="action">The action that is being taken with the row.</param>
		/// <param name="columnInError">The column in error.</param>
		/// <param name="message">The message to show the user.</param>
		/// <param name="type">The type of message.</param>
		/// <param name="hint">The hint for the message box.</param>
        private void Construct(DataRow row, DataRowAction action, string columnInError, string message, MessageType type, MessageHint hint)
		{
			_messageHint= hint;
			_messageType = type;
			_message = message;
			_columnInError = columnInError;
			_action = action;
            _row = row;
            

            if (_row != null)
            {
                _rowInError = row.Table.Rows.Count;
                bool bFoundIt = false;
                int  iDeleted = 0;
                for (int i=0; i<row.Table.Rows.Count; i++)
                {
                    if (row.Table.Rows[i] == _row)
                    {
                        _rowInError = i;
                        bFoundIt = true;
                        break;
                    }
                    else if (row.Table.Rows[i].RowState == DataRowState.Deleted)
                    {
                        iDeleted += 1;
                    }
                }

                if (!bFoundIt)
                {
                    _rowInError = _rowInError - iDeleted;
                }
            }
            else 
            {
                _rowInError = -1;
            }

		}

		/// <summary>
		/// This is a property that exposes a hint used by the user interface
		/// to affect the message box displayed to the user.
		/// </summary>
		public MessageHint DisplayHint
		{
			get{return(_messageHint);}
		}

		/// <summary>
		///  This is a hint used by the user interface to affect
		///  the MessageBox.Type shown the user.
		/// </summary>
		public MessageType TypeOfMessage
		{
			get{return(_messageType);}
		}
        
        /// <summary>
        /// This is a hint for the client 
        /// </summary>
        public int RowInError
        {
            get{return(_rowInError);}
        }

		/// <summary>
		///  This is a hint for the client who handles this exception.  By exposing
		///  some information about the row in error it is possible to do more automatic 
		///  handling.  A  return value of null means the exception was not associated with 
		///  a row
		/// </summary>
        public DataRow Row
		{
            get{return(_row);}
		}

		/// <summary>
		///  This is a hint for the client who handles this exception.  By exposing
		///  some information about the row in error it is possible to do more automatic 
		///  handling.
		/// </summary>
		public DataRowAction Action
		{
			get{return(_action);}
		}

		/// <summary>
		///  This is a hint for the client who handles this exception.  By exposing
		///  some information about the row in error it is possible to do more automatic 
		///  handling.
		/// </summary>
		public string BadColumnName
		{
			get{return(_columnInError);}
		}

		/// <summary>
		///  The message to show the user.
		/// </summary>
		public override string Message
		{
			get{ return (_message); }
		}

        /// <summary>
        /// Clears the errors of the row in error.
        /// </summary>
        public void ClearRowErrors()
        {
            if (_row != null)
            {
                _row.ClearErrors();
            }
        }
        
		/// <summary>
		/// Place the RowColumnException into a serialization stream.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("RowInError",_rowInError);
			info.AddValue("Action",_action);
			info.AddValue("RowColumnMessage",_message);
			info.AddValue("BadColumnName",_columnInError);
			// DataRow is not serializable, so the row stays behind and Row reads null after transport.
			info.AddValue("Row",null);
			info.AddValue("MessageType",_messageType);
			info.AddValue("MessageHint",_messageHint);

            base.GetObjectData(info,context);
		}
	}
}
