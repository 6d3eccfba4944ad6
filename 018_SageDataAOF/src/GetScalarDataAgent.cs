using System.ComponentModel;

namespace Sage.Data.AOF
{
	#region GetScalarDataAgent
	/// <summary>
	/// Gets the first column of the first row returned for the specified command and command group.
	/// </summary>
	[DescriptionAttribute("Gets the first column in the first row in the data set from the underlying DataAccessor for the specified command and commandGroup"), 
	CategoryAttribute("Data")]
	public class GetScalarDataAgent : DataAgentBase
	{
		#region Members
		private string _commandGroup = "";
		private string _command = "";
		private string _resultingObjectName = "NewObject";
		#endregion

		#region Constructors
		public GetScalarDataAgent() {}
		#endregion

		#region DataAgentBase overrides
		protected override void OnActivate() 
		{
			#region Parameter Validations
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.CommandGroup, "CommandGroup", this.GetType().Name);
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.Command, "Command", this.GetType().Name);
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.ResultingObjectName, "ResultingObjectName", this.GetType().Name);
			#endregion
			
			base.OnActivate();
			// The first column of the first row is stored as returned, which may be null or DBNull
			// when no rows come back.
			object result = Accessor.ExecuteScalarCommand(this.CommandGroup, this.Command, this.workingSet);
			// AddValue is used rather than SetValue, so a repeated run under the same
			// ResultingObjectName may conflict.
			this.workingSet.AddValue(this.ResultingObjectName, result);
		}
		#endregion

		#region Properties

		/// <summary>
		/// The command group on which the command will be issued
		/// </summary>
		[DescriptionAttribute("The command group on which the command will be issued")]
		public string CommandGroup
		{
			get {return _commandGroup;}
			set {_commandGroup = value;}
		}


		/// <summary>
		/// The Data Tier <code>Command</code> to issue in the specified <code>CommandGroup</code>
		/// </summary>
		[DescriptionAttribute("The data tier command to issue in the specified command group")]
		public string Command
		{
			get {return _command;}
			set {_command = value;}
		}


		/// <summary>
		/// Get or set the name of the resulting object (first column, first row of the result set from a 
		/// call to the database) as it will be added to the working set.
		/// </summary>
		[DescriptionAttribute("The name that will be used for the return parameter when it is added to the working set")]
		public string ResultingObjectName
		{
			get { return _resultingObjectName; }
			set { _resultingObjectName = value; }
		}

		#endregion
	}
	#endregion
}
