/*
 * Runs the service host as a separate mono process and sends messages through ProxyFactory's
 * channels to an EchoTarget registered in this process. StartHost waits for one line of the host's
 * output before any test runs. StopHost first calls ProxyFactory.Cleanup, then closes the host's
 * standard input and waits up to ten seconds for it to exit.
 */
using System;
using System.Diagnostics;
using System.IO;
using NUnit.Framework;
using Sage.Messaging;
using Sage.ServiceHost;

namespace Sage.ServiceHost.Tests
{
	/// <summary>
	/// A message target in this process, reached by the host through remoting.
	/// </summary>
	public class EchoTarget : MarshalByRefObject, IMessageTargetWithReturn
	{
		/// <summary>
		/// Answers with a success response that carries the message id read from the descriptor and
		/// one string return parameter, Echo. For example, the argument "hello" comes back as "echo
		/// hello".
		/// </summary>
		public string ReceiveMessage(string xmlTypeDescriptor, object argument)
		{
			SuccessResponse response = new SuccessResponse(new MessageTypeDescriptorReader(xmlTypeDescriptor).MessageId);
			response.ReturnParams.Add(new ReturnParam("Echo", "echo " + argument, "System.String"));
			return response.Xml;
		}
	}

	[TestFixture]
	public class ProxyFactoryTests
	{
		private Process _host;

		[OneTimeSetUp]
		public void StartHost()
		{
			ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + Path.Combine(TestContext.CurrentContext.TestDirectory, "Sage.ServiceHost.Host.exe") + "\"");
			start.UseShellExecute = false;
			start.RedirectStandardInput = true;
			start.RedirectStandardOutput = true;
			_host = Process.Start(start);
			// Blocks until the host writes its first line, so tests begin only after that output
			// appears.
			_host.StandardOutput.ReadLine();
		}

		[OneTimeTearDown]
		public void StopHost()
		{
			ProxyFactory.Cleanup();
			_host.StandardInput.Close();
			_host.WaitForExit(10000);
		}

		[Test]
		public void MessageReachesRegisteredTargetThroughHost()
		{
			EchoTarget target = new EchoTarget();
			ITargetCache cache = ProxyFactory.LocalMessageBoardTargetCache;
			cache.AddRunningTarget("Ping", target);
			IMessageChannel channel = ProxyFactory.LocalMessageBoardChannel;

			// The response collection parses the channel's reply. Exactly one success is expected,
			// because one target is registered under Ping.
			MessageResponseCollection responses = new MessageResponseCollection(channel.SendMessage(new MessageTypeDescriptor("Ping").Xml, "hello"));
			Assert.AreEqual(1, responses.SuccessCount);
			Assert.AreEqual("echo hello", responses.Successes.Find("Ping").ReturnParams.Find("Echo").Value);
			Assert.IsTrue(ProxyFactory.IsServerResponsive);

			cache.RemoveRunningTarget("Ping", target);
			// Once the target is removed, the same message gets no success at all.
			Assert.AreEqual(0, new MessageResponseCollection(channel.SendMessage(new MessageTypeDescriptor("Ping").Xml, "gone")).SuccessCount);

			// After Cleanup the factory registers its channels again; the server channel's return
			// address envelope reaches the same target.
			ProxyFactory.Cleanup();
			ProxyFactory.LocalMessageBoardTargetCache.AddRunningTarget("Ping", new EchoTarget());
			responses = new MessageResponseCollection(ProxyFactory.ServerMessageBoardChannel.SendMessage(new MessageTypeDescriptor("Ping").Xml, "again"));
			Assert.AreEqual("echo again", responses.Successes.Find("Ping").ReturnParams.Find("Echo").Value);
		}

		[Test]
		public void NonPublicKeyIsRefused()
		{
			// A key that the factory does not offer publicly is refused with ArgumentException.
			Assert.Throws<ArgumentException>(delegate { ProxyFactory.CreateInstance("_LocalMessageBoardChannel"); });
		}

		[Test]
		public void TargetThatIsNoMessageTargetIsRefused()
		{
			// An array of MarshalByRefObject is not a message target, so registering it throws.
			Assert.Throws<ArgumentException>(delegate { ProxyFactory.LocalMessageBoardTargetCache.AddRunningTarget("Ping", new MarshalByRefObject[0]); });
		}
	}
}
