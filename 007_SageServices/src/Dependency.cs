using System.Xml.Serialization;

namespace Sage.Services
{
    /// <summary> Specify a dependent patch for our parent patch </summary>
    public class Dependency
	{
        // WARNING - do not remove this blank constructor, it is needed for XML serialization
        public Dependency()
        {
        }

        #region private members
        /// <summary>
        /// Id of another patch that the parent patch relies on.
        /// </summary>
        private int _patchId = 0;
        #endregion

        #region serializer members
        [XmlAttribute]
        public int PatchId
		{
			get { return this._patchId; }
            set { this._patchId = value; }
        }
		#endregion
	}
}
