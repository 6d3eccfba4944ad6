using System.Xml.Serialization;

using Sage.Messaging;

namespace Sage.AOF
{
	/// <summary>
	/// A container class that holds the state of a command, as it
	/// pertains to an accompanying agent.  This class usually accompanies
	/// an agent, and is returned from an OnQuery message.
	/// </summary>
	public class CommandState
	{
		bool _enabled = true;
		bool _visible = true;
		bool _checked = false;
		
		#region Enabled
		public bool Enabled
		{
			get { return _enabled; }
			set { _enabled = value; }
		}
		#endregion

		#region Visible
		public bool Visible
		{
			get { return _visible; }
			set { _visible = value; }
		}
		#endregion

		#region Checked
		public bool Checked
		{
			get{ return _checked; }
			set{ _checked = value; }
		}
		#endregion
	}

	/// <summary>
	/// this class takes in a return xml string that represents a
	/// query, with a return parameter named "CommandState" being
	/// a serialized version of an AOF CommandState object.
	/// </summary>
	public sealed class CommandStateExtractor
	{
		private CommandStateExtractor () {}

		/// <summary>
		/// Starts from an all-false state, which is returned unless the response holds exactly one
		/// success whose CommandState parameter deserializes.
		/// </summary>
		public static CommandState GetCommandState( string successId, string xml )
		{
			CommandState state = new CommandState();
			state.Enabled = false;
			state.Visible = false;
			state.Checked = false;

			MessageResponseCollection messages = new MessageResponseCollection( xml );

			// we have a single return parameter
			if ( messages.SuccessCount == 1 )
			{
				// Find is assumed to locate successId and the parameter. The code does not check
				// whether they are missing.
				string s = messages.Successes.Find( successId ).ReturnParams.Find( "CommandState" ).Value;

				CommandState deserializedState =
					(CommandState)SettingsCoordinator.GenericDeserialize( s, typeof( CommandState ) );

				if ( deserializedState != null )
				{
					state = deserializedState;
				}
			}

			return state;
		}
	}
}
