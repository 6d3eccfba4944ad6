/*
 * Wraps an EntityService so that every command goes through a StandardExceptionHandler that
 * carries a caption. Each call first clears the record of the previous failure. A failure the
 * handler reports as handled is swallowed and recorded in HandledException and Exception; any
 * other failure is rethrown as a plain Exception with the original as its inner exception. The
 * service and the handler are each created on first use and reused for the life of the proxy.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Sage.AOF;
using Sage.Diagnostics;
using Sage.Data.AOF;
using Sage.Business.AOF;
using Sage.Data.CRE.Transactional;

namespace Sage.Windows.Forms.CRE.Shared
{
    public class ServiceProxy : IService 
    {
        #region Data Members

        private IConnectionInfo _connectionInfo;
        private EntityService _entityService;
        private StandardExceptionHandler _exceptionHandler;
        /// <summary>
        /// These describe only the most recent call, because PrepareForServiceCall resets them at
        /// the start of each one.
        /// </summary>
        private bool _bHandledException = false;
        private Exception _handledException;
        private string _strCaption;

        #endregion Data Members

        #region Constructors

        public ServiceProxy(IConnectionInfo connectionInfo)
        {
            _connectionInfo = connectionInfo;
            // Default caption passed to the handler when none is given.
            _strCaption = "Error";
        }

        public ServiceProxy(IConnectionInfo connectionInfo, string caption)
        {
            _connectionInfo = connectionInfo;
            _strCaption = caption;
        }

        #endregion Constructors

        #region IService Implementation

        public void Execute(string command, Hashtable inputParameters)
        {
            PrepareForServiceCall();

            try
            {
                EntityService.Execute(command, inputParameters);
            }
            catch( Exception ex )
            {
                if( !HandleException( ex ) )
                {
                    throw new Exception( ex.Message, ex );
                }
            }
        }

        public void Execute(string command)
        {
            PrepareForServiceCall();
            try
            {
                EntityService.Execute(command);
            }
            catch( Exception ex )
            {
                if( !HandleException( ex ) )
                {
                    throw new Exception( ex.Message, ex );
                }
            }
        }

        public Hashtable ExecuteAndReturn(string command, Hashtable inputParameters, string[] outputParameters)
        {
            PrepareForServiceCall();
            Hashtable wsResults = null;
            try
            {
                // When the handler absorbs the exception, wsResults stays null and null is
                // returned, so a null result can mean a handled failure.
                wsResults = EntityService.ExecuteAndReturn(command, inputParameters, outputParameters);
            }
            catch( Exception ex )
            {
                if( !HandleException( ex ) )
                {
                    throw new Exception( ex.Message, ex );
                }
            }
            return wsResults;
        }

        public Hashtable ExecuteAndReturn(string command, string[] outputParameters)
        {
            PrepareForServiceCall();
            Hashtable wsResults = null;
            try
            {
                wsResults = EntityService.ExecuteAndReturn(command, outputParameters);
            }
            catch( Exception ex )
            {
                if( !HandleException( ex ) )
                {
                    throw new Exception( ex.Message, ex );
                }
            }
            return wsResults;
        }

        #endregion IService Implementation

        #region Support Routines

        private void PrepareForServiceCall()
        {
            _bHandledException = false;
            _handledException = null;
        }

        private bool HandleException( Exception ex )
        {
            // The handler's own Exception is copied only when it reports the exception as handled.
            _bHandledException = this.StandardExceptionHandler.HandleException( ex );
            if( _bHandledException )
            {
                _handledException = this.StandardExceptionHandler.Exception;
            }
            return _bHandledException;
        }

        private EntityService EntityService
        {
            get
            {
                if( _entityService == null )
                {
                    // Built from the constructor's connection info on the first call and reused
                    // afterwards.
                    _entityService = new EntityService( _connectionInfo );
                }
                return _entityService;
            }
        }

        private StandardExceptionHandler StandardExceptionHandler
        {
            get
            {
                if( _exceptionHandler == null )
                {
                    // The caption is fixed when the handler is first built.
                    _exceptionHandler = new StandardExceptionHandler(_strCaption);
                }
                return _exceptionHandler;
            }
        }

        /// <summary>
        /// True after a call whose failure the handler absorbed. False after a successful call or
        /// before any call.
        /// </summary>
        public bool HandledException
        {
            get { return _bHandledException; }
        }
        public Exception Exception
        {
            get { return _handledException; }
        }
        
        #endregion Support Routines
    }
}
