using System.Data.SqlClient;
using System.Xml.Serialization;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Serializable state for one column, identified by DataName, with visibility, position and
	/// width written as XML attributes.
	/// </summary>
	public class ColState
	{
		#region Properties

		/// <summary>
		/// Get or set the DataName property. 
		/// </summary>
		[XmlAttribute]
		public string DataName
		{
			get {return _dataName;}
			set {_dataName = value;}
		}

		/// <summary>
		/// Get or set the Hidden property. 
		/// </summary>
		[XmlAttribute]
		public bool Hidden
		{
			get {return this._hidden;}
			set {this._hidden = value;}
		}
		
		/// <summary>
		/// Get or set the Location property. 
		/// </summary>
		[XmlAttribute]
		public int Location
		{
			get {return this._location;}
			set {this._location = value;}
		}
		
		/// <summary>
		/// Get or set the Width property. 
		/// </summary>
		[XmlAttribute]
		public int Width
		{
			get {return this._width;}
			set {this._width = value;}
		}
		#endregion

		#region Member Variables

		bool   _hidden   = false;
		int    _location = 0;
		/// <summary>
		/// Defaults to an empty name and zero location and width when the attributes are missing
		/// from the stored XML.
		/// </summary>
		string _dataName = "";
		int    _width    = 0;

		#endregion

		public ColState()
		{
		}
	}
}
