using System;
using System.Collections;
using System.IO;
using Microsoft.Win32;
using Sage.Messaging;
using Sage.ServiceHost;

namespace ServiceHostClient
{
	/// <summary>
	/// The example's message target, published to the host through the target cache.
	/// </summary>
	public class EchoTarget : MarshalByRefObject, IMessageTargetWithReturn
	{
		public string ReceiveMessage(string xmlTypeDescriptor, object argument)
		{
			SuccessResponse response = new SuccessResponse(new MessageTypeDescriptorReader(xmlTypeDescriptor).MessageId);
			response.ReturnParams.Add(new ReturnParam("Echo", "echo " + argument, "System.String"));
			return response.Xml;
		}
	}

	/// <summary>
	/// A client of the service host (the stand-in host must run): registers a target of its own
	/// for a message type, sends the user's text through the local and the server message board,
	/// asks whether the server responds, removes the target and cleans up. Then, as the installer
	/// does, runs the install plug-in for a server name and shows what ConfigureServiceHost makes
	/// of it, and the uninstall step.
	/// </summary>
	public static class Program
	{
		private const string MessageId = "ServiceHostClient.Echo";
		private const string General = @"Software\Solvinor\General";

		public static int Main(string[] args)
		{
			string text = args.Length > 0 ? args[0] : "hello";
			string server = args.Length > 1 ? args[1] : "ACCTSRV";

			EchoTarget target = new EchoTarget();
			ProxyFactory.LocalMessageBoardTargetCache.AddRunningTarget(MessageId, target);
			Console.WriteLine("1. target registered for {0} through ProxyFactory.LocalMessageBoardTargetCache", MessageId);
			Send("2. local board", ProxyFactory.LocalMessageBoardChannel, text);
			Send("3. server board", ProxyFactory.ServerMessageBoardChannel, text);
			Console.WriteLine("4. IsServerResponsive: {0}", ProxyFactory.IsServerResponsive);
			ProxyFactory.LocalMessageBoardTargetCache.RemoveRunningTarget(MessageId, target);
			Send("5. target removed; local board", ProxyFactory.LocalMessageBoardChannel, text);
			ProxyFactory.Cleanup();
			Console.WriteLine("6. ProxyFactory.Cleanup: channels unregistered");

			// What the installer finds: a workstation whose enterprise system folder is on the server.
			RegistryKey general = Registry.LocalMachine.OpenSubKey(General);
			bool generalExisted = general != null;
			if (general != null) general.Close();
			using (RegistryKey key = Registry.LocalMachine.CreateSubKey(General))
			{
				key.SetValue("System Mode", "Client");
				key.SetValue("Enterprise System Directory", @"\\" + server + @"\Accounting\System");
			}
			((IInstallServiceHost)new InstallServiceHost()).AfterCommit(TextWriter.Null, new Hashtable(), new Hashtable());
			using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Sage\ServiceHost"))
			{
				Console.WriteLine(@"7. install plug-in for \\{0}\Accounting\System: HKLM SOFTWARE\Sage\ServiceHost Server = {1}",
					server, key != null ? key.GetValue("Server") : "(no key: this machine is the server)");
			}
			Configuration("8.");
			((IInstallServiceHost)new InstallServiceHost()).AfterUninstall(TextWriter.Null, new Hashtable(), new Hashtable());
			Console.WriteLine(@"9. uninstall: HKLM SOFTWARE\Sage\ServiceHost {0}", Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Sage\ServiceHost") == null ? "removed" : "still there");
			Configuration("10.");

			using (RegistryKey key = Registry.LocalMachine.OpenSubKey(General, true))
			{
				key.DeleteValue("System Mode", false);
				key.DeleteValue("Enterprise System Directory", false);
			}
			if (!generalExisted) Registry.LocalMachine.DeleteSubKeyTree(General, false);
			return 0;
		}

		private static void Send(string step, IMessageChannel channel, string text)
		{
			MessageResponseCollection responses = new MessageResponseCollection(channel.SendMessage(new MessageTypeDescriptor(MessageId).Xml, text));
			Console.WriteLine("{0}: sent '{1}', {2} response(s){3}", step, text, responses.SuccessCount,
				responses.SuccessCount > 0 ? ": " + responses.Successes.Find(MessageId).ReturnParams.Find("Echo").Value : "");
		}

		private static void Configuration(string step)
		{
			IConfigureServiceHost configuration = new ConfigureServiceHost();
			Console.WriteLine("{0} ConfigureServiceHost: mode {1}, server {2}, {3}", step, configuration.OperationModes,
				configuration.ServerName, configuration.WorkstationConnectedState);
		}
	}
}
