using System.ComponentModel;

namespace Sage.Data.AOF
{
	#region ExecuteNonQueryCommandAgent
	/// <summary>
	/// Executes a database command that does not return any data.
	/// </summary>
	[CategoryAttribute("Data"), DescriptionAttribute("Executes a database command that does not return any data, such as CREATE, INSERT, UPDATE, etc.")]
	public class ExecuteNonQueryCommandAgent : DataAgentBase
	{
		#region Members
		private string _commandGroup = "";
		private string _command = "";
		#endregion


		#region Constructors
		public ExecuteNonQueryCommandAgent() {}
		#endregion


		#region DataAgentBase overrides
		protected override void OnActivate() 
		{
			// Both names are validated before queued working-set values are applied and before any
			// database call.
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.CommandGroup, "CommandGroup", this.GetType().Name);
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.Command, "Command", this.GetType().Name);
			base.OnActivate();
			
			// Every parameter value comes from the working set. The command may run inside a named
			// transaction through the Accessor.
			this.Accessor.ExecuteNonQueryCommand(this.CommandGroup, this.Command, this.workingSet);
		}
		#endregion


		#region Properties
		/// <summary>
		/// Gets or sets the command group.
		/// </summary>
		/// <value>The command group.</value>
		[DescriptionAttribute("The command group on which the command will be issued")]
		public string CommandGroup
		{
			get { return _commandGroup; }
			set { _commandGroup = value; }
		}


		/// <summary>
		/// Gets or sets the Data Tier <code>Command</code> to issue in the specified <code>CommandGroup</code>
		/// </summary>
		/// <value>The command.</value>
		[DescriptionAttribute("The data tier command to issue in the specified command group")]
		public string Command
		{
			get { return _command; }
			set { _command = value; }
		}
		#endregion
	}
	#endregion
}
