using System;
using System.Collections;
using System.Runtime.Remoting;
using System.Threading;
using System.Globalization;
using System.ComponentModel;

namespace Sage.AOF
{
	/// <summary>
	/// Summary description for ServiceBase.
	/// </summary>
	public abstract class ServiceBase : MarshalByRefObject, IService, IRequireLicensing
	{	
		private IAgentFactory _factory;
		private string[] _licenseKeys;
		private bool _licensed;

        #region Constructors
		/// <summary>
		/// Constructs an instance of IService.
		/// </summary>
		protected ServiceBase()
		{
		}
        #endregion

        #region Execution Methods
		/// <summary>
		/// Executes the <paramref name="command"/> for this service, using the given input parameters to satisfy the requested action.
		/// </summary>
		/// <param name="command">An ID, specifying the feature of this service to invoke.</param>
		/// <param name="inputParameters">A <see cref="System.Collections.Hashtable"/> containing the input context required for the <paramref name="command"/>.</param>
		public void Execute(string command, Hashtable inputParameters)
        {
            // Every call gets a fresh working set, so no values carry over from one execution to
            // the next.
            this.ActivateAgent(command, NewWorkingSet(inputParameters));
        }

		/// <summary>
		/// Executes the <paramref name="command"/> for this service, using no input to satisfy the requested action.
		/// </summary>
		/// <param name="command">An ID, specifying the feature of this service to invoke.</param>
		public void Execute(string command)
        {
            this.ActivateAgent(command, NewWorkingSet(null));
        }

        /// <summary>
        /// Executes the <paramref name="command"/> for this service, using no input to satisfy the requested action,
        /// and returns the results of the activation as a <see cref="System.Collections.Hashtable"/> filled with data for
        /// each key specified in <paramref name="outputParameters"/>.
        /// </summary>
        /// <param name="command">An ID, specifying the feature of this service to invoke.</param>
        /// <param name="outputParameters"> The names of results from the activation of <see cref="IAgent"/> corresponding to specific features of this service.</param>
        public Hashtable ExecuteAndReturn(string command, string[] outputParameters)
        {
            WorkingSet outputSet = NewWorkingSet(null);
            this.ActivateAgent(command, outputSet);
            // Only the requested keys are returned, and the reserved license entry has already
            // been removed by this point.
            return outputSet.ExportValues(outputParameters);
        }
		/// <summary>
		/// Executes the <paramref name="command"/> for this service, using the given input parameters to satisfy the requested action,
		/// and returns the results of the activation of as a <see cref="System.Collections.Hashtable"/> filled with data for
		/// each key specified in <paramref name="outputParameters"/>.
		/// </summary>
		/// <param name="command">An ID, specifying the feature of this service to invoke.</param>
		/// <param name="inputParameters">A <see cref="System.Collections.Hashtable"/> containing the input context required for the <paramref name="command"/>.</param>
		/// <param name="outputParameters"> The names of results from the activation of <see cref="IAgent"/> corresponding to specific features of this service.</param>
		public Hashtable ExecuteAndReturn(string command, Hashtable inputParameters, string[] outputParameters)
        {
            WorkingSet outputSet = NewWorkingSet(inputParameters);
            this.ActivateAgent(command, outputSet);
            return outputSet.ExportValues(outputParameters);
        }
        #endregion

        #region Internal/Protected Properties
		/// <summary>
		/// Gets/Sets the IAgentFactory for the service.
		/// </summary>
		/// <remarks>This exposes the IAgentFactory for loosely-coupling Agents from a Service.</remarks>
		protected IAgentFactory Factory
        {
            get 
            {
                // The factory is created lazily on first use. There is no lock here, so concurrent
                // first calls may initialize it twice.
                if (_factory == null) 
                { 
                    this.InitializeFactory(); 
                }
                return _factory;
            }
            set { _factory = value; }
        }
        #endregion

        #region Remoting Methods
		/// <summary>
		/// Supports lifetime management for subclasses of ServiceBase.
		/// </summary>
		/// <remarks>
		/// The default value of null indicates that the service has an infinite lifetime.
		/// </remarks>
		/// <returns>The newly created ILease object.</returns>
		public override object InitializeLifetimeService()
		{
			// A null lease keeps the remoted instance alive for as long as its host process runs.
			return null;
		}
		#endregion

		#region Internal/Protected Abstract Methods
        /// <summary>
        /// When implemented in deriving classes, set the <see cref="IAgentFactory"/> to use for the service.
        /// </summary>
        /// <remarks>
        /// The factory should always be set before accessing this base's public methods, because
        /// the factory is required to obtain the Agents for execution. Using this base's <see cref="Factory"/> 
        /// property will ensure that the factory has been initialized and will delegate to this method if necessary.
        /// </remarks>
        protected abstract void InitializeFactory();
		#endregion

		#region Internal/Protected Abstract Properties
        /// <summary>
        /// When implemented in deriving classes, provides the <see cref="SerialNumber"/> value 
        /// to check against when providing runtime control of services.
        /// </summary>
        protected abstract string RuntimeLicense { get; }

        /// <summary>
        /// When implemented in deriving classes, provides the <see cref="SerialNumber"/> value 
        /// provided when the derived service class was licensed.
        /// </summary>
        protected abstract string DeveloperLicense { get; }
		#endregion

        #region Helpers
        private void ActivateAgent(string agentId, WorkingSet workingSet)
        {
            // Until ApplyLicenses succeeds every execution throws LicenseException, and no agent
            // is created.
            if (_licensed)
            {
                // The agent can read the license keys from the working set only while it is
                // running.
                workingSet.AddValue("@LicenseKeys@", _licenseKeys);
                IAgent agent = this.Factory.GetAgent(agentId);
                // GetAgent returns null for an unknown ID, which throws NullReferenceException
                // here. If Activate throws, the next line is skipped and the key entry stays in
                // the working set.
                agent.Activate(workingSet);
                workingSet.RemoveValue("@LicenseKeys@");
            }    
            else
            {
                CultureInfo cultureInfo = Thread.CurrentThread.CurrentCulture;        
                string messageFormat = StringTable.GetString("CallerIsNotLicensedErrorFormat");
                string message = string.Format(cultureInfo, messageFormat, this.GetType().Name);
                throw new LicenseException(this.GetType(), this, message);
            }
        }
        private static WorkingSet NewWorkingSet(Hashtable initialValues)
        {
            WorkingSet workingSet = new WorkingSet();
            if (initialValues != null) { workingSet.ImportValues(initialValues); }
            return workingSet;
        }
        private static bool LicenseInSet(string license, string[] licenseKeys)
        {
            bool licenseFound = false;
            // A null key array throws here. A null license matches only a null element.
            foreach(string licenseKey in licenseKeys)
            {
                if (licenseKey == license)
                {
                    licenseFound = true;
                    break;
                }
            }
            return licenseFound;
        }
        #endregion

        #region IRequireLicensing Members
        /// <summary>
        /// Applies the set of licenses to the IService
        /// </summary>
        /// <param name="licenses">string[]</param>
        public bool ApplyLicenses(string[] licenses)
        {
            bool licensed = false;
            // A rejected set leaves any earlier accepted licenses in place and never clears
            // _licensed.
            if (LicenseInSet(RuntimeLicense, licenses))
            {
                _licenseKeys = licenses;
                _licensed = true;
                licensed = true;
            }
            return licensed;
        }
        #endregion
    }
}
