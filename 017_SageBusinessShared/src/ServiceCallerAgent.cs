using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using Sage.Diagnostics;
using Sage.Business.AOF;
using Sage.AOF;

namespace Sage.Business.Shared
{
	/// <summary>
	/// An agent that can be activated to make a call into a service provider
	/// </summary>
	[Description("Calls into the specified service on activation"), Category("Business")]
	public class ServiceCallerAgent : Agent
	{
		private string _workingSetServiceKey = "";
		private string _workingSetCommandKey = "";
		private string _workingSetReturnParamsKey = "";
		private string _workingSetInputParamsKey = "";
		
		private string _command = "";
		private string _service = "";
		private Hashtable _inputParams = new Hashtable();
		private StringCollection _inputParamNames = new StringCollection();
		private StringCollection _returnParams = new StringCollection();
		private bool _exportReturnParams = true;
		/// <summary>
		/// Constructor
		/// </summary>
		public ServiceCallerAgent()
		{
		}

		/// <summary>
		/// Invoke the service and update the desired items in the working set with output parameters
		/// </summary>
		protected override void OnActivate()
		{
			// Service and command are resolved before anything else, so a missing or empty name
			// fails validation before any connection is opened.
			string service = GetService();
			string command = GetCommand();
			Hashtable inputParams = GetInputParams();
			string[] returnParamsNames = GetReturnParamsNames();

			EntityService es = new EntityService(EntityService.GetDefaultConnection(workingSet));
			// The service and command are joined as "service:command", for example "Orders" and
			// "Save" give "Orders:Save".
			string compositeServiceCommandKey = string.Format("{0}:{1}", service, command);
			// A null array of return names means no return values were asked for, so the call is
			// made without collecting results.
			if (returnParamsNames != null)
			{
				Hashtable returnParams = null;
				if (inputParams != null)
				{
					returnParams = es.ExecuteAndReturn(compositeServiceCommandKey, inputParams, returnParamsNames);
				}
				else
				{
					returnParams = es.ExecuteAndReturn(compositeServiceCommandKey, returnParamsNames);
				}
				// Returned values are written into the working set under their own names, so later
				// agents and condition checks read them from there.
				workingSet.ImportValues(returnParams); // Insert into working set

				if (ExportReturnParams) // Assimilate names from execution into existing output parameter names collection
				{
					// Names are merged only into an existing "OutputParameterNames" collection;
					// this agent never creates one.
					if (workingSet.Contains("OutputParameterNames"))
					{
						StringCollection outputParameterNames = (StringCollection)workingSet.GetValue("OutputParameterNames");
						foreach (object key in returnParams.Keys)
						{
							string outputParameterName = key.ToString();
							// Empty names are skipped and duplicates are not added again, so
							// running twice leaves the collection unchanged.
							if ((outputParameterName.Length > 0) && (outputParameterNames.Contains(outputParameterName) == false))
							{
								outputParameterNames.Add(outputParameterName);
							}
						}
					}
				}
			}
			else // No output parameters desired
			{
				if (inputParams != null)
				{
					es.Execute(compositeServiceCommandKey, inputParams);
				}
				else
				{
					es.Execute(compositeServiceCommandKey);
				}
			}
		}

		/// <summary>
		/// Ascertains the service to call, either from a static value or the working set value if available
		/// </summary>
		/// <returns>Service name</returns>
		private string GetService()
		{
			string service = this.Service; // Use static value from designer
			if (this.WorkingSetServiceKey.Length > 0)
			{
				// A non-empty key takes precedence over the static Service value, and the working
				// set value must be a string or the cast throws.
				service = (string)this.workingSet.GetValue(this.WorkingSetServiceKey); // Retrieve value in working set from specified key
			}
			ArgumentValidator.ValidateNonEmptyString(service, "Service", GetType().ToString());
			return service;
		}

		/// <summary>
		/// Ascertains the command to call, either from a static value or the working set value if available
		/// </summary>
		/// <returns>Command name</returns>
		private string GetCommand()
		{
			string command = this.Command; // Use static value from designer
			if (this.WorkingSetCommandKey.Length > 0)
			{
				// A non-empty key takes precedence over the static Command value, and the working
				// set value must be a string or the cast throws.
				command = (string)this.workingSet.GetValue(this.WorkingSetCommandKey); // Retrieve value in working set from specified key
			}
			ArgumentValidator.ValidateNonEmptyString(command, "Command", GetType().ToString());
			return command;
		}

		/// <summary>
		/// Return an amalgamated set of named input parameters to pass to the underlying service
		/// </summary>
		/// <returns>Named input parameters</returns>
		private Hashtable GetInputParams()
		{
			// Sources are merged in priority order: names listed in the working set, then
			// InputParamNames, then the static InputParams table. The first source to supply a
			// name wins.
			Hashtable inputParams = new Hashtable();

			if (this.WorkingSetInputParamsKey.Length > 0 && this.workingSet.Contains(this.WorkingSetInputParamsKey))
			{
				// The value stored under this key must be a string array; names it lists that are
				// absent from the working set are silently skipped.
				string[] inputParameterNames = (string[])this.workingSet.GetValue(this.WorkingSetInputParamsKey);
				foreach (string inputParameterName in inputParameterNames)
				{
					if (this.workingSet.Contains(inputParameterName))
					{
						inputParams.Add(inputParameterName, this.workingSet.GetValue(inputParameterName));
					}
				}
			}

			if (this.InputParamNames.Count > 0)
			{
				string[] inputParameterNames = new string[this.InputParamNames.Count];
				this.InputParamNames.CopyTo(inputParameterNames, 0);
				foreach (string inputParameterName in inputParameterNames)
				{
					// The Contains check is needed because Hashtable.Add throws on a duplicate
					// key.
					if (this.workingSet.Contains(inputParameterName) && (inputParams.Contains(inputParameterName) == false))
					{
						inputParams.Add(inputParameterName, this.workingSet.GetValue(inputParameterName));
					}
				}
			}

			foreach (object inputParameterName in this.InputParams.Keys)
			{
				if (inputParams.Contains(inputParameterName) == false)
				{
					inputParams.Add(inputParameterName, this.InputParams[inputParameterName]);
				}
			}

			// An empty result becomes null so the caller picks the overload that takes no input
			// parameters.
			if (inputParams.Count > 0)
			{
				return inputParams;
			}

			return null;
		}

		/// <summary>
		/// Return an amalgamated set of output parameter names desired to be returned
		/// </summary>
		/// <returns>output parameter names</returns>
		private string[] GetReturnParamsNames()
		{
			StringCollection parameterNames = new StringCollection();

			// Working set names come first, then static ReturnParams names that are not already
			// present, so each name appears only once.
			if (this.WorkingSetReturnParamsKey.Length > 0 && this.workingSet.Contains(this.WorkingSetReturnParamsKey))
			{
				string[] parametersFromWorkingSet = (string[])this.workingSet.GetValue(this.WorkingSetReturnParamsKey);
				if (parametersFromWorkingSet != null)
				{
					parameterNames.AddRange(parametersFromWorkingSet); // Hash values from working set often returned as string[]
				}
			}
			foreach (string parameterName in this.ReturnParams)
			{
				if (parameterNames.Contains(parameterName) == false)
				{
					parameterNames.Add(parameterName);
				}
			}
			// Null rather than an empty array tells OnActivate to call the service without
			// collecting return values.
			string[] returnParams = null;
			if (parameterNames.Count > 0)
			{
				returnParams = new string[parameterNames.Count];
				parameterNames.CopyTo(returnParams, 0);
			}
			return returnParams;
		}

		/// <summary>
		/// The name of the working set key that contains the name of the service
		/// </summary>
		[Description("The name of a working set key that is the service to call.  Alternatively, statically specify the service to call using the Service property."), Category("WorkingSet Service Call Information")]
		public string WorkingSetServiceKey
		{
			get { return this._workingSetServiceKey; }
			set { this._workingSetServiceKey = value; }
		}

		/// <summary>
		/// The name of the working set key that contains the command to issue to the service
		/// </summary>
		[Description("The name of a working set key that is the command to issue.  Alternatively, statically specify the command using the Command property."), Category("WorkingSet Service Call Information")]
		public string WorkingSetCommandKey
		{
			get { return this._workingSetCommandKey; }
			set { this._workingSetCommandKey = value; }
		}
		
		/// <summary>
		/// The name of the working set key that contains an array of input parameter names to be extracted from the 
		/// working set and passed into the service
		/// </summary>
		[Description("Name of a WorkingSet value that is a string[] of input parameters to pass into the service.  The string[] will be used to export values from the working set before calling into the service in order to pass them into the service."), Category("WorkingSet Service Call Information")]
		public string WorkingSetInputParamsKey
		{
			get { return this._workingSetInputParamsKey; }
			set { this._workingSetInputParamsKey = value; }
		}
		
		/// <summary>
		/// The name of the working set key that contains an array of return parameter names
		/// </summary>
		[Description("Name of a WorkingSet value that is a string[] of parameters to pass into the service"), Category("WorkingSet Service Call Information")]
		public string WorkingSetReturnParamsKey
		{
			get { return this._workingSetReturnParamsKey; }
			set { this._workingSetReturnParamsKey = value; }
		}
		
		/// <summary>
		/// The name of the service to call
		/// </summary>
		[Description("Specify the service to call or specify.  Alternatively use the WorkingSetServiceKey property."), Category("Static Service Call Information")]
		public string Service
		{
			get { return this._service; }
			set { this._service = value; }
		}

		/// <summary>
		/// The command to issue to the service
		/// </summary>
		[Description("Specify the command to issue.  Alternatively use the WorkingSetCommandKey property."), Category("Static Service Call Information")]
		public string Command
		{
			get { return this._command; }
			set { this._command = value; }
		}

		/// <summary>
		/// Collection of desired return param names
		/// </summary>
		[Description("collection of return parameters"), Category("Static Service Call Information"), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Editor("System.Windows.Forms.Design.StringCollectionEditor, System.Design, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", "System.Drawing.Design.UITypeEditor, System.Drawing, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public StringCollection ReturnParams
		{
			get { return this._returnParams; }
		}

		/// <summary>
		/// Collection of input parameter names
		/// </summary>
		[Description("string collection of input parameter names to be extracted from the working set"), Category("Static Service Call Information"), Browsable(false)]
		public StringCollection InputParamNames
		{
			get { return this._inputParamNames; }
		}

		/// <summary>
		/// Name value pair collection of input parameters
		/// </summary>
		[Description("hashtable of input params"), Category("Static Service Call Information"), Browsable(false)]
		public Hashtable InputParams
		{
			get { return this._inputParams; }
		}

		/// <summary>
		/// Flag represening whether default behavior, exporting return params out of agent, should apply when agent completes execution
		/// </summary>
		[Description("Control whether output parameters returned from this call are also to be returned by default from the calling service"), Category("Agent Properties")]
		public bool ExportReturnParams
		{
			get { return this._exportReturnParams; }
			set { this._exportReturnParams = value; }
		}
	}
}
