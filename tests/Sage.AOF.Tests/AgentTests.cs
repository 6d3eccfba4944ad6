/*
 * Exercises the agent activation cycle and the message boards that activated agents answer on.
 * AgentTests drives GreetingAgent, ForgetfulAgent, StepAgent and CompositeAgent through Activate
 * on a WorkingSet. It checks event order, cancellation, how input and output failures are wrapped,
 * logged and rethrown, and that a handled ActivationError is swallowed. MessagingTests activates a
 * PingAgent and sends and posts messages on the working set's boards. It then checks that Dispose
 * stops the agent from answering.
 */
using System;
using System.Collections;
using NUnit.Framework;
using Sage.AOF;
using Sage.Messaging;

namespace Sage.AOF.Tests
{
	[TestFixture]
	public class AgentTests
	{
		[Test]
		public void ActivateChecksInputsRunsAgentChecksOutputsAndRaisesEvents()
		{
			WorkingSet ws = new WorkingSet();
			ws.AddValue("Name", "Ann");
			GreetingAgent agent = new GreetingAgent();
			ArrayList events = new ArrayList();
			// Recording whether Message exists yet proves Activating fires before the agent writes
			// its output, so the expected entry is "activating:False".
			agent.Activating += delegate(object s, ActivatingAgentEventArgs e) { events.Add("activating:" + ws.Contains("Message")); };
			agent.Activated += delegate(object s, AgentActivatedEventArgs e) { events.Add("activated:" + e.WorkingSet.GetValue("Message")); };

			agent.Activate(ws);

			Assert.AreEqual("Hi, Ann", ws.GetValue("Message"));
			// Activating must come before Activated, and Activated must already see the finished
			// "Hi, Ann".
			Assert.AreEqual(new object[] { "activating:False", "activated:Hi, Ann" }, events.ToArray());
		}

		[Test]
		public void CancelledActivationRunsNothing()
		{
			WorkingSet ws = new WorkingSet();
			GreetingAgent agent = new GreetingAgent();
			// Setting CancelActivate in Activating stops activation before the agent body runs, so
			// Message is never written.
			agent.Activating += delegate(object s, ActivatingAgentEventArgs e) { e.CancelActivate = true; };

			agent.Activate(ws);

			Assert.IsFalse(ws.Contains("Message"));
		}

		[Test]
		public void MissingOrWrongInputIsWrappedLoggedAndRethrown()
		{
			// LogCapture collects log text for the length of the using block, so the test can
			// check that the wrapped error was logged.
			using (LogCapture log = new LogCapture())
			{
				WorkingSet ws = new WorkingSet();
				GreetingAgent agent = new GreetingAgent();
				agent.InstanceName = "Front";

				Exception missing = Assert.Throws<Exception>(delegate { agent.Activate(ws); });
				Assert.AreEqual("Activation error during ValidateInputs in GreetingAgent(Front)", missing.Message);
				Assert.IsInstanceOf<ArgumentException>(missing.InnerException);
				StringAssert.StartsWith("The working set has no value Name, which GreetingAgent needs.", missing.InnerException.Message);
				StringAssert.Contains("Activation error during ValidateInputs in GreetingAgent(Front)", log.Text.ToString());

				// A value that is present but of the wrong type fails at the same ValidateInputs
				// step, and Message stays absent because the agent body never ran.
				ws.AddValue("Name", 42);
				Exception wrong = Assert.Throws<Exception>(delegate { agent.Activate(ws); });
				StringAssert.StartsWith("The working set value Name is a System.Int32, but GreetingAgent needs a System.String.", wrong.InnerException.Message);
				Assert.IsFalse(ws.Contains("Message"));
			}
		}

		[Test]
		public void MissingOutputFailsAtValidateOutputs()
		{
			// ForgetfulAgent passes its input checks but leaves its output unset, so the failure
			// is reported at ValidateOutputs.
			Exception e = Assert.Throws<Exception>(delegate { new ForgetfulAgent().Activate(new WorkingSet()); });
			Assert.AreEqual("Activation error during ValidateOutputs in ForgetfulAgent", e.Message);
		}

		[Test]
		public void HandledActivationErrorIsSwallowed()
		{
			ForgetfulAgent agent = new ForgetfulAgent();
			Exception seen = null;
			// Marking ErrorHandled makes Activate return normally, and the handler receives the
			// inner ArgumentException rather than the wrapping Exception.
			agent.ActivationError += delegate(object s, OnAgentErrorEventArgs e) { seen = e.Error; e.ErrorHandled = true; };

			agent.Activate(new WorkingSet());

			Assert.IsInstanceOf<ArgumentException>(seen);
		}

		[Test]
		public void CompositeAgentActivatesSubAgentsInOrderOnOneWorkingSet()
		{
			CompositeAgent composite = new CompositeAgent();
			foreach (string step in new string[] { "open", "read", "close" })
			{
				StepAgent agent = new StepAgent();
				agent.Step = step;
				composite.AddAgent(agent);
			}
			WorkingSet ws = new WorkingSet();

			composite.Activate(ws);

			// The Steps list holds the steps in the order they were added, showing that the
			// sub-agents ran in sequence on the same working set.
			Assert.AreEqual(new object[] { "open", "read", "close" }, ((ArrayList)ws.GetValue("Steps")).ToArray());
		}
	}

	[TestFixture]
	public class MessagingTests
	{
		[Test]
		public void MessagesReachAgentsThroughTheBoardAndComeBackAsResponses()
		{
			WorkingSet ws = new WorkingSet();
			PingAgent agent = new PingAgent();
			agent.Activate(ws);
			IMessageBoard local = ws.MessageBoard(WorkingSetScope.Local);

			// SendMessage returns response XML, which MessageResponseCollection parses so the test
			// can count successes and read the Echo return parameter.
			MessageResponseCollection ping = new MessageResponseCollection(local.SendMessage(new MessageTypeDescriptor("Ping").Xml, "hello"));
			Assert.AreEqual(1, ping.SuccessCount);
			Assert.AreEqual("hello", ping.Successes.Find("Ping").ReturnParams.Find("Echo").Value);

			// The PingUpdateUI response is turned into a CommandState whose Enabled, Visible and
			// Checked flags the agent sets.
			CommandState state = CommandStateExtractor.GetCommandState("PingUpdateUI", local.SendMessage(new MessageTypeDescriptor("PingUpdateUI").Xml, null));
			Assert.IsFalse(state.Enabled);
			Assert.IsTrue(state.Visible);
			Assert.IsTrue(state.Checked);

			// A method returning nothing answers with a plain success.
			MessageResponseCollection reset = new MessageResponseCollection(new WorkingSet().MessageBoard(WorkingSetScope.AppDomain).SendMessage(new MessageTypeDescriptor("Reset").Xml, null));
			// The AppDomain board of a separate WorkingSet still reaches the agent activated on
			// ws, so that scope spans working sets.
			Assert.AreEqual(1, reset.SuccessCount);
			Assert.AreEqual(1, agent.Resets);

			// After Dispose, neither the Local nor the AppDomain board reaches the agent, so both
			// later sends get zero successes.
			agent.Dispose();
			Assert.AreEqual(0, new MessageResponseCollection(local.SendMessage(new MessageTypeDescriptor("Ping").Xml, "again")).SuccessCount);
			Assert.AreEqual(0, new MessageResponseCollection(ws.MessageBoard(WorkingSetScope.AppDomain).SendMessage(new MessageTypeDescriptor("Reset").Xml, null)).SuccessCount);
		}

		[Test]
		public void PostedMessageAnswersTheCallback()
		{
			WorkingSet ws = new WorkingSet();
			PingAgent agent = new PingAgent();
			agent.Activate(ws);
			string responses = null;
			System.Threading.ManualResetEvent done = new System.Threading.ManualResetEvent(false);

			// PostMessage hands the response XML to the callback, which signals done so the test
			// can wait for it.
			ws.MessageBoard(WorkingSetScope.Local).PostMessage(new MessageTypeDescriptor("Ping").Xml, "later", delegate(string xml) { responses = xml; done.Set(); });

			// The wait is bounded at ten seconds, so a callback that never arrives fails the test
			// instead of hanging it.
			Assert.IsTrue(done.WaitOne(10000));
			Assert.AreEqual("later", new MessageResponseCollection(responses).Successes.Find("Ping").ReturnParams.Find("Echo").Value);
			agent.Dispose();
		}
	}
}
