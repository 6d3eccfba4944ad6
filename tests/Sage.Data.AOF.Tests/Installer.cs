using System;
using System.IO;
using NUnit.Framework;

namespace Sage.Data.AOF.Tests
{
	/// <summary>
	/// What an installer puts in place before the tests run: the Providers and CommandMaps files
	/// shipped beside the tests, in &lt;CommonApplicationData&gt;/Sage/Data.
	/// </summary>
	internal static class Installer
	{
		public static readonly string Data = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Sage", "Data");

		public static void ProvidersAndCommandMaps()
		{
			string shipped = Path.Combine(TestContext.CurrentContext.TestDirectory, "Sage", "Data");
			Copy(Path.Combine(shipped, "Providers"), Path.Combine(Data, "Providers"));
			Copy(Path.Combine(shipped, "CommandMaps"), Path.Combine(Data, "CommandMaps"));
		}

		/// <summary>
		/// Copies the XML files of a folder into another, made when missing.
		/// </summary>
		public static void Copy(string from, string to)
		{
			Directory.CreateDirectory(to);
			foreach (string file in Directory.GetFiles(from, "*.xml"))
			{
				File.Copy(file, Path.Combine(to, Path.GetFileName(file)), true);
			}
		}
	}

	/// <summary>A SQLite file reached through the Pervasive provider.</summary>
	public class FileConnectionInfo : ConnectionInfo
	{
		public readonly string File;

		public FileConnectionInfo(string file) : base("Pervasive") { File = file; }

		protected override string GetConnectionString() { return "Data Source=" + File; }
		protected override IConnectionInfo CreateType() { return new FileConnectionInfo(File); }
	}
}
