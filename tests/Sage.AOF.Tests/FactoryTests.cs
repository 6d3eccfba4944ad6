/*
 * Checks the ways agents are obtained and stored: from agent XML embedded in the test assembly,
 * from attributed factory methods found by reflection, from factory registrations in a tsPath
 * folder, and through a serializer round trip of a composite agent. Each agent lookup is checked
 * by activating the agent through Greet and reading the message it writes.
 */
using System;
using NUnit.Framework;
using Sage.AOF;

namespace Sage.AOF.Tests
{
	[TestFixture]
	public class FactoryTests
	{
		/// <summary>
		/// Builds a fresh working set holding only Name, activates the agent on it and returns the
		/// Message it wrote.
		/// </summary>
		private static string Greet(IAgent agent, string name)
		{
			WorkingSet ws = new WorkingSet();
			ws.AddValue("Name", name);
			agent.Activate(ws);
			return (string)ws.GetValue("Message");
		}

		[Test]
		public void ResourceAgentFactoryBuildsAgentsFromEmbeddedAgentXml()
		{
			ResourceAgentFactory factory = new ResourceAgentFactory("Sage.AOF.Tests.Agents", typeof(FactoryTests).Assembly);

			// The agent answers "Hello" rather than GreetingAgent's default "Hi", so its Greeting
			// was set from the embedded XML.
			GreetingAgent agent = (GreetingAgent)factory.GetAgent("Greeter");

			Assert.AreEqual("Greeter", agent.InstanceName);
			Assert.AreEqual("Hello, Ann", Greet(agent, "Ann"));
		}

		[Test]
		public void ReflectionAgentFactoryCallsTheAgentIdMethodOfAnAgentFactory()
		{
			ReflectionAgentFactory factory = new ReflectionAgentFactory();

			Assert.AreEqual("Howdy, Bob", Greet(factory.GetAgent("Greeter"), "Bob"));
			// An id with no matching AgentId method yields null rather than an exception.
			Assert.IsNull(factory.GetAgent("Nobody"));
		}

		[Test]
		public void AgentFactoryProviderReadsFactoriesFromATsPathFolder()
		{
			AgentFactoryProvider provider = new AgentFactoryProvider("tsPath://TestAgentFactories");

			Assert.AreEqual("Salut, Eve", Greet(provider.GetFactory("Greetings").GetAgent("Salut"), "Eve"));
			// Repeated lookups return the same cached factory instance.
			Assert.AreSame(provider.GetFactory("Greetings"), provider.GetFactory("Greetings"));
			Assert.IsNull(provider.GetFactory("Unknown"));
		}

		[Test]
		public void AgentSerializerRoundTripsACompositeAgent()
		{
			CompositeAgent composite = new CompositeAgent();
			composite.InstanceName = "Pair";
			GreetingAgent first = new GreetingAgent();
			first.Greeting = "Hey";
			composite.AddAgent(first);
			composite.AddAgent(new StepAgent());

			string xml = AgentSerializer.Serialize(composite);
			CompositeAgent copy = (CompositeAgent)AgentSerializer.DeSerialize(xml);

			StringAssert.Contains("Codebase='[tsPath://Shared]'", xml);
			Assert.AreEqual("Pair", copy.InstanceName);
			// Sub-agent order survives the round trip: index 0 keeps its Greeting and index 1 is
			// still a StepAgent.
			Assert.AreEqual(2, copy.SubAgents.Count);
			Assert.AreEqual("Hey", ((GreetingAgent)copy.SubAgents[0]).Greeting);
			Assert.IsInstanceOf<StepAgent>(copy.SubAgents[1]);
		}
	}
}
