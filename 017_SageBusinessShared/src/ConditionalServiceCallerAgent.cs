using System;
using System.ComponentModel;
using Sage.Diagnostics;
using Sage.Business.AOF;
using Sage.AOF;

namespace Sage.Business.Shared
{
	/// <summary>
	/// An agent that can be activated to make a call into a service provider and which also has the
	/// ability to conditionally call into services based on the results
	/// </summary>
	[Description("Conditionally makes calls based on the results of the main service call"), Category("Business")]
	public class ConditionalServiceCallerAgent : ServiceCallerAgent
	{
		private string _successValue;
		private string _returnParamName;
		private ServiceCallerAgent _successAgent;
		private ServiceCallerAgent _failureAgent;

		/// <summary>
		/// Constructor
		/// </summary>
		public ConditionalServiceCallerAgent()
		{
		}

		/// <summary>
		/// Invoke the service and optionally call into a service on conditional execution
		/// </summary>
		protected override void OnActivate()
		{
			// The name of the result parameter is required, because the branch decision cannot be
			// made without it.
			ArgumentValidator.ValidateNonEmptyString(this.ConditionalReturnParamName, "ConditionalReturnParamName", GetType().ToString());
			
			// This must run before base.OnActivate so that the main call also returns the value
			// the condition reads. The name is added permanently to ReturnParams, though only
			// once.
			PrepareReturnParams(); // Include return parameter to use for conditional check
			
			base.OnActivate();     // Call main service to obtain results

			// The success branch always runs when the condition matches, even if OnSuccess has no
			// service configured.
			if (MeetsConditions()) // Determine if sub services should be called
			{
				this.OnSuccess.Activate(workingSet);
			}
			// Invoke OnFailure, if a service for it was supplied
			else if ((_failureAgent != null && this.OnFailure.Service.Length > 0) ||
				(this.OnFailure.WorkingSetServiceKey.Length > 0))
			{
				this.OnFailure.Activate(workingSet);
			}
		}

		/// <summary>
		/// Include the conditional return param, if not previously specified, for returning results for conditional execution checking
		/// </summary>
		private void PrepareReturnParams()
		{
			if (this.ReturnParams.Contains(this.ConditionalReturnParamName) == false)
			{
				this.ReturnParams.Add(this.ConditionalReturnParamName);
			}
		}

		/// <summary>
		/// Based on return params from main service call, determine if conditional calls should be made to sub-services
		/// </summary>
		/// <returns>True if the returned value matches the success value</returns>
		private bool MeetsConditions()
		{
			bool meetsConditions = false;
			// A missing result counts as not met. The comparison ignores case, so "true" matches
			// "TRUE".
			if (this.workingSet.Contains(this.ConditionalReturnParamName))
			{
				string resultValue = this.workingSet.GetValue(this.ConditionalReturnParamName).ToString();
				string resultValueUpper = resultValue.ToUpper();
				string successValueUpper = this.ConditionSuccessValue.ToUpper();
				if (resultValueUpper == successValueUpper)
				{
					meetsConditions = true;
				}
			}
			return meetsConditions;
		}
		/// <summary>
		/// Property representing the value to be expected from executing the service to determine if sub services
		/// should be called
		/// </summary>
		[Description("The value that is the return param is compared against when deciding to activate the sub-agents"), Category("Conditional evaluation")]
		public string ConditionSuccessValue
		{
			get { return _successValue; }
			set { _successValue = value; }
		}

		/// <summary>
		/// Property representing the name of the status parameter returned from main service to be compared against
		/// conditional value
		/// </summary>
		[Description("The name of the return parameter that will be compared against the success value"), Category("Conditional evaluation")]
		public string ConditionalReturnParamName
		{
			get { return _returnParamName; }
			set { _returnParamName = value; }
		}

		/// <summary>
		/// An inlined agent representing a conditional call to a service when the main service conditions are met
		/// </summary>
		[Category("Conditional execution")]
		public ServiceCallerAgent OnSuccess
		{
			get
			{
				// The agent is created lazily, so this getter never returns null.
				if (_successAgent == null)
				{
					_successAgent = new ServiceCallerAgent();
				}
				return _successAgent;
			}
		}

		/// <summary>
		/// An inlined agent representing a conditional call to a service when the main service conditions are not met
		/// </summary>
		[Category("Conditional execution")]
		public ServiceCallerAgent OnFailure
		{
			get
			{
				if (_failureAgent == null)
				{
					_failureAgent = new ServiceCallerAgent();
				}
				return _failureAgent;
			}
		}
	}
}
