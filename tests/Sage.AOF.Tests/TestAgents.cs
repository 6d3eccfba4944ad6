/*
 * Supplies the agents, factories, service and trace listener that the AOF tests load by type,
 * attribute or registration. Agents read and write the working set passed to Activate through the
 * inherited workingSet field. Message targets are private methods named in AgentTargets
 * attributes, and they answer with success-response XML.
 */
using System;
using System.Collections;
using System.Diagnostics;
using Sage.AOF;
using Sage.Messaging;

namespace Sage.AOF.Tests
{
	/// <summary>Writes "Message" = Greeting + ", " + Name.</summary>
	[AgentInput("Name", "System.String")]
	[AgentOutput("Message", "System.String")]
	public class GreetingAgent : Agent
	{
		private string _greeting = "Hi";

		public string Greeting
		{
			get { return _greeting; }
			set { _greeting = value; }
		}

		protected override void OnActivate()
		{
			// With the default greeting and a Name of "Ann", this writes "Hi, Ann".
			workingSet.SetValue("Message", _greeting + ", " + workingSet.GetValue("Name"));
		}
	}

	/// <summary>Declares an output it never writes.</summary>
	[AgentOutput("Result", "System.Int32")]
	public class ForgetfulAgent : Agent
	{
		protected override void OnActivate() {}
	}

	/// <summary>Appends its Step to the working set's "Steps" list.</summary>
	public class StepAgent : Agent
	{
		public string Step { get; set; }

		protected override void OnActivate()
		{
			// The first StepAgent to run on a working set creates the list, and every later
			// StepAgent appends to it, so the list records the activation order.
			if (!workingSet.Contains("Steps"))
			{
				workingSet.AddValue("Steps", new ArrayList());
			}
			((ArrayList)workingSet.GetValue("Steps")).Add(Step);
		}
	}

	/// <summary>
	/// The names listed match the private methods below; Reset is registered separately with
	/// AppDomain working-set scope.
	/// </summary>
	[AgentTargets("Ping, PingUpdateUI")]
	[AgentTargets("Reset", WorkingSetScope.AppDomain)]
	public class PingAgent : Agent
	{
		/// <summary>
		/// Counts the Reset messages received.
		/// </summary>
		public int Resets;

		protected override void OnActivate() {}

		private string Ping(IMessageTypeDescriptorReader reader, object argument)
		{
			SuccessResponse response = new SuccessResponse(reader.MessageId);
			// Echoes the message argument as the Echo return parameter; a non-string argument
			// makes the cast throw.
			response.ReturnParams.Add(new ReturnParam("Echo", (string)argument, "System.String"));
			return response.Xml;
		}

		private string PingUpdateUI(IMessageTypeDescriptorReader reader, object argument)
		{
			CommandState state = new CommandState();
			state.Enabled = false;
			state.Checked = true;
			SuccessResponse response = new SuccessResponse(reader.MessageId);
			// The command state travels as serialized text with Enabled false and Checked true,
			// and Visible left at its default.
			response.ReturnParams.Add(new ReturnParam("CommandState", SettingsCoordinator.GenericSerialize(state), "Sage.AOF.CommandState"));
			return response.Xml;
		}

		private void Reset(IMessageTypeDescriptorReader reader, object argument)
		{
			Resets++;
		}
	}

	[AgentFactory]
	public class TestAgentLibrary
	{
		/// <summary>
		/// ReflectionAgentFactory returns this method's agent for the id "Greeter", so that agent
		/// says "Howdy".
		/// </summary>
		[AgentId("Greeter")]
		public IAgent MakeGreeter()
		{
			GreetingAgent agent = new GreetingAgent();
			agent.Greeting = "Howdy";
			return agent;
		}
	}

	/// <summary>Registered in AgentFactories/Greetings.xml.</summary>
	public class GreetingAgentFactory : IAgentFactory
	{
		public IAgent GetAgent(string agentId)
		{
			GreetingAgent agent = new GreetingAgent();
			// The requested id becomes the greeting, so asking for "Salut" yields "Salut, Eve".
			agent.Greeting = agentId;
			return agent;
		}
	}

	/// <summary>Registered in Services/Greetings.xml; its runtime licence is this test's own.</summary>
	public class GreetingService : ServiceBase
	{
		public const string TestRuntimeLicense = "greeting-service-test-runtime";

		/// <summary>
		/// This service's agents are found by reflection over AgentFactory classes such as
		/// TestAgentLibrary.
		/// </summary>
		protected override void InitializeFactory() { Factory = new ReflectionAgentFactory(); }
		protected override string RuntimeLicense { get { return TestRuntimeLicense; } }
		protected override string DeveloperLicense { get { return null; } }
	}

	/// <summary>Collects what EventLogger writes to the trace.</summary>
	public sealed class LogCapture : TraceListener
	{
		public readonly System.Text.StringBuilder Text = new System.Text.StringBuilder();

		/// <summary>
		/// The listener joins the global Trace.Listeners on construction and leaves only on
		/// Dispose, so a capture that is never disposed keeps collecting every later trace write.
		/// </summary>
		public LogCapture() { Trace.Listeners.Add(this); }
		public override void Write(string message) { Text.Append(message); }
		public override void WriteLine(string message) { Text.AppendLine(message); }
		protected override void Dispose(bool disposing) { Trace.Listeners.Remove(this); base.Dispose(disposing); }
	}
}
