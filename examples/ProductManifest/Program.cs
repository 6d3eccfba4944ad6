/*
 * Records two suites in a product manifest, saves it, loads it again and queries it, applies a
 * patch, saves again, and prints the file. One ProductManifest instance writes and is disposed
 * before a second instance is created for the reload. A COM-facing manifest object reports on the
 * same product before and after the patch step. The order matters: the reload follows the first
 * Save, and the final file read follows the second.
 */
using System;
using System.IO;
using Sage.Services;

namespace ProductManifestExample
{
	/// <summary>
	/// Does an installer's part with the product manifest: records a suite with a product and its
	/// patches (the user's names and versions, or defaults) beside a tools suite already
	/// installed, saves the manifest where Sage.Tools reads it, loads it again, queries it by
	/// patch status, applies the available patch, shows a duplicate suite refused, and prints the
	/// file.
	/// </summary>
	public static class Program
	{
		public static int Main(string[] args)
		{
			// Each positional argument defaults on its own; "Payroll 8.0" gives suite Payroll 8.0
			// with product General Ledger and patch version 8.0.1.
			string suiteName = args.Length > 0 ? args[0] : "Accounting";
			string version = args.Length > 1 ? args[1] : "7.0";
			string productName = args.Length > 2 ? args[2] : "General Ledger";
			// By default the patch version is the suite version plus ".1", so 7.0 gives 7.0.1.
			string patchVersion = args.Length > 3 ? args[3] : version + ".1";

			ProductManifest manifest = new ProductManifest();
			manifest.Suites.Add(MakeSuite(suiteName, version, productName, patchVersion, Patch.PatchStatus.AVAILABLE));
			manifest.Suites.Add(MakeSuite("Tools", "1.0", "Updater", "1.0.3", Patch.PatchStatus.INSTALLED));
			manifest.Save();
			manifest.Dispose();
			Console.WriteLine("1. saved suites {0} {1} ({2} {1}, patch 1 to {3} AVAILABLE) and Tools 1.0 (Updater, patch 1 INSTALLED) to {4}",
				suiteName, version, productName, patchVersion, ProductManifest.GetFileName());

			ProductManifest loaded = new ProductManifest(true);
			Console.WriteLine("2. loaded again: {0} suite(s)", loaded.Suites.Count);
			COMEnabledProductManifest com = new COMEnabledProductManifest();
			Console.WriteLine("   COM client: HasProduct({0} {1}, {2})={3}, version {4}, current version '{5}'", suiteName, version, productName,
				com.HasProduct(suiteName, version, productName), com.GetProductVersion(suiteName, version, productName),
				com.GetProductCurrentVersion(suiteName, version, productName));
			Query(loaded, "3.");

			// Looked up by the same suite name, version and product name that MakeSuite used in
			// step 1.
			Product product = loaded.GetSuite(suiteName, version).GetProduct(productName);
			product.ApplyPatch(1);
			// Applying the patch and setting its status are separate steps, as in MakeSuite, so
			// both are done before saving.
			product.GetPatch(1).Status = Patch.PatchStatus.INSTALLED;
			loaded.Save();
			Console.WriteLine("4. applied patch 1 and marked it INSTALLED; COM client: current version of {0} is now {1}",
				productName, com.GetProductCurrentVersion(suiteName, version, productName));
			Query(loaded, "5.");

			try
			{
				// A suite with the same name and version as one already present throws
				// ArgumentException, which is caught and printed. No Save follows, so the file
				// keeps the state of step 4.
				loaded.Suites.Add(MakeSuite(suiteName, version, "Payroll", patchVersion, Patch.PatchStatus.AVAILABLE));
			}
			catch (ArgumentException refused)
			{
				Console.WriteLine("6. a second suite {0} {1} refused: {2}", suiteName, version, refused.Message);
			}
			loaded.Dispose();

			Console.WriteLine("7. {0}:", ProductManifest.GetFileName());
			Console.WriteLine(File.ReadAllText(ProductManifest.GetFileName()));
			return 0;
		}

		/// <summary>
		/// Builds one product whose Version and CurrentVersion both equal the suite version, with
		/// one patch whose id is 1, named, for example, "General Ledger 7.0.1". A patch created as
		/// INSTALLED is also applied to its product.
		/// </summary>
		private static Suite MakeSuite(string name, string version, string productName, string patchVersion, Patch.PatchStatus status)
		{
			Suite suite = new Suite();
			suite.Name = name;
			suite.Version = version;
			Product product = new Product();
			product.ProductName = productName;
			product.Version = product.CurrentVersion = version;
			Patch patch = new Patch();
			patch.PatchId = 1;
			patch.PatchName = productName + " " + patchVersion;
			patch.PatchVersion = patchVersion;
			patch.Status = status;
			product.Patches.Add(patch);
			if (status == Patch.PatchStatus.INSTALLED)
			{
				product.ApplyPatch(patch.PatchId);
			}
			suite.Products.Add(product);
			return suite;
		}

		/// <summary>
		/// The suites with a product patch in each status.
		/// </summary>
		private static void Query(ProductManifest manifest, string step)
		{
			// Prints one line per PatchStatus value; a status with no matching suites prints "
			// none".
			foreach (Patch.PatchStatus status in Enum.GetValues(typeof(Patch.PatchStatus)))
			{
				string names = "";
				foreach (Suite suite in manifest.GetSuites(status))
				{
					names += " " + suite.Name + " " + suite.Version;
				}
				Console.WriteLine("{0} suites with {1} patches:{2}", step, status, names.Length > 0 ? names : " none");
			}
		}
	}
}
