/*
 * Saves and reloads a product manifest of suites, products and patches, and checks how it handles
 * a missing or empty file, a duplicate suite and unknown patch ids. SetUp sets
 * ProductManifest.testing and deletes the manifest file, so each test starts with no file.
 * TearDown deletes the file again and clears the flag last. Manifests built with true load from
 * the file; those built from a string parse that text.
 */
using System;
using System.IO;
using NUnit.Framework;
using Sage.Services;

namespace Sage.Services.Tests
{
    [TestFixture]
    public class ProductManifestTests
    {
        [SetUp]
        public void SetUp()
        {
            // Set before the first GetFileName call and cleared after the last, so every file
            // operation in a test runs with the flag on.
            ProductManifest.testing = true;
            File.Delete(ProductManifest.GetFileName());
        }

        [TearDown]
        public void TearDown()
        {
            File.Delete(ProductManifest.GetFileName());
            ProductManifest.testing = false;
        }

        /// <summary>
        /// Builds a version 7.0 suite with one GL product and a suite patch with id 3. The
        /// product's patch 12, version 7.0.12, depends on patch 11 and carries the given status,
        /// which is what GetSuites filters on.
        /// </summary>
        private static Suite MakeSuite(string name, Patch.PatchStatus status)
        {
            Suite suite = new Suite();
            suite.Name = name;
            suite.Version = "7.0";
            Product product = new Product();
            product.ProductName = "GL";
            product.Version = "7.0";
            Patch patch = new Patch();
            patch.PatchId = 12;
            patch.PatchVersion = "7.0.12";
            patch.Status = status;
            Dependency dependency = new Dependency();
            dependency.PatchId = 11;
            patch.Dependencies.Add(dependency);
            product.Patches.Add(patch);
            suite.Products.Add(product);
            Patch suitePatch = new Patch();
            suitePatch.PatchId = 3;
            suite.SuitePatches.Add(suitePatch);
            return suite;
        }

        [Test]
        public void SavedManifestLoadsBackWithSuitesAndPatches()
        {
            ProductManifest manifest = new ProductManifest();
            manifest.Suites.Add(MakeSuite("Accounting", Patch.PatchStatus.DOWNLOADED));
            manifest.Suites.Add(MakeSuite("Payroll", Patch.PatchStatus.INSTALLED));
            // Save writes the file that the manifest constructed with true reads below.
            manifest.Save();
            manifest.Dispose();

            // GetSuite matches on both name and version, so the same name at 8.0 gives null.
            ProductManifest loaded = new ProductManifest(true);
            Suite suite = loaded.GetSuite("Accounting", "7.0");
            Assert.IsNotNull(suite);
            Product product = suite.GetProduct("GL");
            Assert.AreEqual("7.0.12", product.GetPatch(12).PatchVersion);
            Assert.AreEqual(1, product.GetPatch(12).Dependencies.Count);
            Assert.IsNotNull(suite.GetSuitePatch(3));
            Assert.IsNull(loaded.GetSuite("Accounting", "8.0"));

            // Only the Payroll suite carries an INSTALLED patch, so exactly one suite matches, and
            // none is AVAILABLE.
            Assert.AreEqual(1, loaded.GetSuites(Patch.PatchStatus.INSTALLED).Count);
            Assert.AreEqual("Payroll", ((Suite)loaded.GetSuites(Patch.PatchStatus.INSTALLED)[0]).Name);
            Assert.AreEqual(0, loaded.GetSuites(Patch.PatchStatus.AVAILABLE).Count);

            // Applying patch 12 sets CurrentVersion to that patch's version. GetData then yields
            // text from which a new manifest is built with the change kept.
            product.ApplyPatch(12);
            Assert.AreEqual("7.0.12", product.CurrentVersion);
            ProductManifest copy = new ProductManifest(loaded.GetData());
            Assert.AreEqual("7.0.12", copy.GetSuite("Accounting", "7.0").GetProduct("GL").CurrentVersion);
            loaded.Dispose();
        }

        [Test]
        public void MissingFileIsWrittenEmptyAndDuplicatesAndUnknownPatchesAreRefused()
        {
            // With no file present, loading leaves the manifest empty and creates the file.
            ProductManifest manifest = new ProductManifest(true);
            Assert.AreEqual(0, manifest.Suites.Count);
            Assert.IsTrue(File.Exists(ProductManifest.GetFileName()));

            manifest.Suites.Add(MakeSuite("Accounting", Patch.PatchStatus.AVAILABLE));
            // Adding a second suite with the same name and version throws.
            Assert.Throws<ArgumentException>(() => manifest.Suites.Add(MakeSuite("Accounting", Patch.PatchStatus.AVAILABLE)));
            Suite suite = manifest.GetSuite("Accounting", "7.0");
            // Id 99 is neither a patch of the product nor a suite patch, so both calls throw.
            Assert.Throws<ArgumentException>(() => suite.GetProduct("GL").ApplyPatch(99));
            Assert.Throws<ArgumentException>(() => suite.ApplySuitePatch(99));
        }

        [Test]
        public void EmptyFileIsWrittenAgainAsAnEmptyManifest()
        {
            // An empty file loads as a manifest with no suites and is written back as text that
            // parses as an empty manifest.
            File.WriteAllText(ProductManifest.GetFileName(), "");

            ProductManifest manifest = new ProductManifest(true);
            Assert.AreEqual(0, manifest.Suites.Count);
            Assert.AreEqual(0, new ProductManifest(File.ReadAllText(ProductManifest.GetFileName())).Suites.Count);
            manifest.Dispose();
        }
    }
}
