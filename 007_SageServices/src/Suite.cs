/*
 * Groups products under a suite name and version, and holds patches that belong to the suite
 * itself rather than to any product. ProductManifest finds a suite by Name and Version, and the
 * COM lookups then call GetProduct on it. Status queries come in two parallel sets: HasProducts
 * and GetProducts look through each product's patches, while HasSuitePatches and GetSuitePatches
 * look only at the suite's own list. ProductManifest.GetSuites uses HasProducts, so a suite whose
 * only matching patches are suite-level ones is left out of its result.
 */
using System;
using System.Collections;
using System.Xml.Serialization;

namespace Sage.Services
{
    /// <summary> Represents a suite group of products </summary>
    public class Suite
    {
        private string _name = "";
        private string _version = "";
        private string _description = "";
        private string _alphaVersion = "";
        /// <summary>
        /// Once the constructor runs, products are keyed by ProductName and suite patches by
        /// PatchId. A duplicate in either list throws ArgumentException on Add.
        /// </summary>
        private UniqueArrayList _productList = new UniqueArrayList();
        private UniqueArrayList _suitePatches = new UniqueArrayList();

        public Suite()
        {
            this._productList.UniqueProperties.Add("ProductName");
            this._suitePatches.UniqueProperties.Add("PatchId");
        }

        [XmlAttribute]
        public string Name
        {
            get { return this._name; }
            set { this._name = value; }
        }
        [XmlAttribute]
        public string Version
        {
            get { return this._version; }
            set { this._version = value; }
        }
        [XmlAttribute]
        public string Description
        {
            get { return this._description; }
            set { this._description = value; }
        }
        [XmlAttribute]
        public string AlphaVersion
        {
            get { return this._alphaVersion; }
            set { this._alphaVersion = value; }
        }

        /// <summary>
        /// List of product codes
        /// </summary>
        [XmlArrayItem(Type = typeof(Product))]
        public ArrayList Products
        {
            get { return this._productList; }
            set
            {
                // Clears the list first, then copies each item through Add, so the uniqueness
                // check also applies to any list that is assigned.
                _productList.Clear();
                foreach (Object product in value)
                    _productList.Add(product);
            }
        }

        /// <summary>
        /// List of suite patches
        /// </summary>
        [XmlArrayItem(Type = typeof(Patch))]
        public ArrayList SuitePatches
        {
            get { return this._suitePatches; }
            set
            {
                this._suitePatches.Clear();
                foreach (Object patch in value)
                    this._suitePatches.Add(patch);
            }
        }

        /// <summary>
        /// Uses an exact, case-sensitive string match and returns the first product with that name,
        /// or null, which callers such as the COM lookups must handle.
        /// </summary>
        public Product GetProduct(string productname)
        {
            foreach (Product p in _productList)
                if (p.ProductName == productname)
                    return p;
            return null;
        }

        /// <summary>
        /// Stops at the first product that has a patch in the given status. With no products, the
        /// result is false.
        /// </summary>
        public bool HasProducts(Patch.PatchStatus status)
        {
            bool returnValue = false;
            foreach (Product p in _productList)
            {
                if (p.HasPatches(status))
                {
                    returnValue = true;
                    break;
                }
            }
            return returnValue;
        }

        /// <summary>
        /// A product with several matching patches still appears only once, and the result is a new
        /// list of the same Product instances.
        /// </summary>
        public ArrayList GetProducts(Patch.PatchStatus status)
        {
            ArrayList returnValue = new ArrayList();
            foreach (Product p in _productList)
            {
                if (p.HasPatches(status))
                    returnValue.Add(p);
            }
            return returnValue;
        }
        public Patch GetSuitePatch(int patchid)
        {
            foreach (Patch p in _suitePatches)
                if (p.PatchId == patchid)
                    return p;
            return null;
        }

        public bool HasSuitePatches(Patch.PatchStatus status)
        {
            bool returnValue = false;
            foreach (Patch p in this._suitePatches)
            {
                if (p.Status == status)
                {
                    returnValue = true;
                    break;
                }
            }
            return returnValue;
        }

        public ArrayList GetSuitePatches(Patch.PatchStatus status)
        {
            ArrayList returnValue = new ArrayList();
            foreach (Patch p in this._suitePatches)
            {
                if (p.Status == status)
                    returnValue.Add(p);
            }
            return returnValue;
        }

        /// <summary>
        /// Unlike Product.ApplyPatch, this sets no version. It throws ArgumentException, for
        /// example "Patch 9 not found", when the id is not in the suite's own patch list.
        /// </summary>
        public void ApplySuitePatch(int patchid)
        {
            Patch _p = GetSuitePatch(patchid);
            if (_p == null)
                throw new System.ArgumentException(string.Format("Patch {0} not found", patchid), "patchid");
        }
    }

}
