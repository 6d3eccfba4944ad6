using System;

namespace Sage.AOF
{
	/// <summary>
	/// this attribute describes the command that the agent is a member of.
	/// </summary>
	[AttributeUsage( AttributeTargets.Method )]
	public sealed class CommandStateAttribute : Attribute
	{
		string _commandDescribed;
		public CommandStateAttribute( string commandDescribed )
		{
			_commandDescribed = commandDescribed;
		}

		public string CommandState
		{
			get { return _commandDescribed; }
		}
	}

	/// <summary>
	/// this attribute encodes the path to the icon that is
	/// associated with the agent.
	/// </summary>
	[AttributeUsage( AttributeTargets.Method )]
	public sealed class CommandIconAttribute : Attribute
	{
		string _resourcePath = "";
		public CommandIconAttribute( string iconResourcePath )
		{
			_resourcePath = iconResourcePath;
		}

		public string IconResourcePath
		{
			get { return _resourcePath; }
		}
	}

	/// <summary>
	/// this is the default tooltip for the command
	/// </summary>
	[AttributeUsage( AttributeTargets.Method )]
	public sealed class CommandToolTipAttribute : Attribute
	{
		string _tooltip = "";
		public CommandToolTipAttribute( string tooltip )
		{
			_tooltip = tooltip;
		}

		public string ToolTip
		{
			get { return _tooltip; }
		}
	}

	/// <summary>
	/// this is the default text that is used when the command
	/// handled by this agent is being displayed via a human UI.
	/// </summary>
	[AttributeUsage( AttributeTargets.Method )]
	public sealed class CommandTextAttribute : Attribute
	{
		string _commandText = "";
		public CommandTextAttribute( string commandText )
		{
			_commandText = commandText;
		}

		public string CommandText
		{
			get { return _commandText; }
		}
	}

	/// <summary>
	/// allows you to attach a "tip" to an agent.
	/// </summary>
	[AttributeUsage( AttributeTargets.Class )]
	public sealed class AgentTipAttribute : Attribute
	{
		string _tip = "";
		public AgentTipAttribute( string tip )
		{
			_tip = tip;
		}

		/// <summary>
		/// Unlike the other attributes here, Tip can be changed after construction.
		/// </summary>
		public string Tip
		{
			get { return _tip; }
			set { _tip = value; }
		}
	}
}
