/*
 * Models one product's names, two version strings, an active flag and its patches, serialized as
 * XML attributes plus a Patch array. Its queries filter the patch list by id or by PatchStatus,
 * and ApplyPatch moves CurrentVersion to the chosen patch's version. Suite calls HasPatches to
 * decide which products have patches in a given state.
 */
using System;
using System.Collections;
using System.Xml.Serialization;

namespace Sage.Services
{
    /// <summary> Represents a product that the Provisioning Server will use as a reference </summary>
    public class Product
    {
        private string _productName = "";
        private string _productDescription = "";
        private string _version = "";
        private string _currentVersion = "";
        private bool _activeProduct = true;
        /// <summary>
        /// The constructor sets PatchId as the key, so two patches with the same id cannot coexist
        /// in one product.
        /// </summary>
        private UniqueArrayList _patches = new UniqueArrayList();

        public Product()
        {
            _patches.UniqueProperties.Add("PatchId");
		}

		#region Serialization Members

		[XmlAttribute]
		public string ProductName
		{
			get { return this._productName; }
			set { this._productName = value; }
		}

		[XmlAttribute]
		public string ProductDescription
		{
			get { return this._productDescription; }
			set { this._productDescription = value; }
		}

		[XmlAttribute]
		public string CurrentVersion
		{
			get { return this._currentVersion; }
			set { this._currentVersion = value; }
		}

		[XmlAttribute]
		public string Version
		{
			get { return this._version; }
			set { this._version = value; }
		}

        /// <summary>
        /// List of patches to be installed
        /// </summary>
        [XmlArrayItem(Type = typeof(Patch))]
        public ArrayList Patches
        {
            get { return this._patches; }
            set
            {
            	this._patches.Clear();
                foreach (Object patch in value)
					this._patches.Add(patch);
            }
        }

        /// <summary> If we need to, we can turn off this evidence... </summary>
        [XmlAttribute]
        public bool Active
        {
            get { return this._activeProduct; }
            set { this._activeProduct = value; }
        }
        #endregion

        /// <summary>
        /// Scans the list in order and returns the first patch whose id matches, or null when none
        /// does.
        /// </summary>
        public Patch GetPatch(int patchid)
        {
            foreach (Patch p in _patches)
                if (p.PatchId == patchid)
                    return p;
            return null;
        }

        public bool HasPatches(Patch.PatchStatus status)
        {
            bool returnValue = false;
            foreach (Patch p in _patches)
            {
                if (p.Status == status)
                {
                    returnValue = true;
                    break;
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Returns a new list on each call, but the Patch objects in it are the same instances this
        /// product holds, so changing their Status changes this product.
        /// </summary>
        public ArrayList GetPatches(Patch.PatchStatus status)
        {
            ArrayList returnValue = new ArrayList();
            foreach (Patch p in _patches)
            {
                if (p.Status == status)
                    returnValue.Add(p);
            }
            return returnValue;
        }

        /// <summary>
        /// For example, if patch 7 has PatchVersion "2.1", CurrentVersion becomes "2.1", while
        /// Version and the patch's Status stay unchanged. An unknown id throws ArgumentException
        /// instead.
        /// </summary>
        public void ApplyPatch(int patchid)
        {
            Patch p = GetPatch(patchid);
            if (p == null)
                throw new System.ArgumentException(string.Format("Patch {0} not found", patchid), "patchid");

            CurrentVersion = p.PatchVersion;
        }
    }
}
