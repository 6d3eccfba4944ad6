using System;
using System.IO;
using Sage.Desktop;

namespace DesktopUpdaters
{
	/// <summary>
	/// The desktop's part: migrates a task configuration through each update provider in turn
	/// and writes the result. Usage: DesktopUpdaters [config.xml [updated.xml]].
	/// </summary>
	internal sealed class Program
	{
		private static void Main(string[] args)
		{
			string input = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TaskConfig.xml");
			string output = args.Length > 1 ? args[1] : "UpdatedTaskConfig.xml";

			string config = File.ReadAllText(input);
			foreach (IConfigUpdateProvider provider in new IConfigUpdateProvider[] { new CodebaseUpdater(), new TSOfficeUpdater() })
			{
				bool updated = provider.Update(config);
				Console.WriteLine("{0}: {1}", provider.GetType().Name, updated ? "updated" : "no change");
				if (updated)
				{
					config = provider.UpdatedConfig;
				}
			}
			File.WriteAllText(output, config);
			Console.WriteLine("Wrote {0}", output);
		}
	}
}
