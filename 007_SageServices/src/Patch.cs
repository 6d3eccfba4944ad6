/*
 * Describes one patch as a flat set of XML attributes plus a nested list of Dependency entries,
 * and is serialized inside a Product's or a Suite's patch list. The parameterless constructor is
 * the one XmlSerializer calls, and it is also where the dependency list gets PatchId as its key.
 */
using System;
using System.Xml.Serialization;
using System.Collections;

namespace Sage.Services
{
    /// <summary> Represents a serviceable item that we need to do work for </summary>
    public class Patch
	{
        /// <summary>
        /// XmlSerializer writes the member name as the Status attribute text, so renaming a member
        /// changes what stored manifests must contain.
        /// </summary>
        public enum PatchStatus
        {
            AVAILABLE,
            DOWNLOADING,
            DOWNLOADED,
            INSTALLED
        }
        #region Private Variables
        private int _patchId = 0;
		private string _patchName = "";
        private string _patchDescription = "";
		private string _patchVersion = "";
		private string _patchLocalLocation = "";
        private string _patchRemoteLocation = "";
		/// <summary>
		/// Because this is a UniqueArrayList, adding a second Dependency with the same PatchId
		/// throws ArgumentException.
		/// </summary>
		private UniqueArrayList _dependencies = new UniqueArrayList();
        private PatchStatus _patchStatus = PatchStatus.AVAILABLE;
		#endregion

		public Patch()
		{
			// Without this key every pair of entries compares equal, so any second dependency
			// would be rejected.
			this._dependencies.UniqueProperties.Add("PatchId");
        }

		#region Serialization Members

		[XmlAttribute]
		public int PatchId
		{
			get { return this._patchId; }
			set { this._patchId = value; }
		}

		[XmlAttribute]
		public string PatchName
		{
			get { return this._patchName; }
			set { this._patchName = value; }
		}

        [XmlAttribute]
		public string PatchLocalLocation
		{
            get { return this._patchLocalLocation; }
            set { this._patchLocalLocation = value; }
		}

        [XmlAttribute]
        public string PatchRemoteLocation
        {
            get { return this._patchRemoteLocation; }
            set { this._patchRemoteLocation = value; }
        }

		[XmlAttribute]
		public string PatchDescription
		{
			get { return this._patchDescription; }
			set { this._patchDescription = value; }
		}

		[XmlAttribute]
		public PatchStatus Status
		{
            get { return this._patchStatus; }
			set { this._patchStatus = value; }
		}

		[XmlAttribute]
		public string PatchVersion
		{
			get { return this._patchVersion; }
			set { this._patchVersion = value; }
		}

		#region Complex Properties
		/// <summary> This property is here for XML Serialization </summary>
		[XmlArrayItem(typeof(Dependency))]
		public ArrayList Dependencies
		{
			get { return this._dependencies; }
			// Copies the items one at a time through Add so the uniqueness rule still applies. A
			// duplicate PatchId in value throws partway through and leaves the earlier items
			// already added.
			set
			{
                this._dependencies.Clear();
				foreach (Object dependency in value)
					this._dependencies.Add(dependency);
			}
		}
		#endregion
		#endregion
	}
}
