/*
 * Describes grid style overrides and stores them as XML. Each StyleFilter pairs a GridStyleInfo
 * with match rules (criteria text, a set of column names and a text formula) and with watermark
 * text and its alignment. StyleFilters holds a list of them that LoadData reads from a file and
 * SaveData writes to one through XmlSerializer.
 */
using System;
using Syncfusion.Windows.Forms.Grid;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Xml.Serialization;
using System.Xml;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Summary description for StyleFilter.
	/// </summary>
	public class StyleFilter
	{
		private GridStyleInfo		_gridStyleInfo	= new GridStyleInfo();
		private string				_criteria		= "";
		private ArrayList			_columnSet		= new ArrayList();
		private string				_textFormula	= "";
		private string				_waterMark		= "";
		private StringAlignment		_waterMarkAlignment = StringAlignment.Near;


		public StyleFilter()
		{
		}

		/// <summary>
		/// Used for serialization only.
		/// </summary>
		public GridStyleInfo Style
		{
			get{return _gridStyleInfo;}
			set{_gridStyleInfo = value;}
		}

		// use this method combined with a CRE filter...
		public string Criteria
		{
			get {return _criteria;}
			set {_criteria = value;}
		}

		// Used to filter by a data column...
		[XmlArrayItem(Type=typeof(string))]
		public ArrayList ColumnSet
		{
			get {return _columnSet;}
			set {_columnSet = value;}
		}

		public string TextFormula
		{
			get {return _textFormula;}
			set {_textFormula = value;}
		}

		public string Watermark
		{
			get {return _waterMark;}
			set {_waterMark = value;}
		}

		public StringAlignment WatermarkAlignment
		{
			get {return _waterMarkAlignment;}
			set {_waterMarkAlignment = value;}
		}
	}

	/// <summary>
	/// Holds a list of criteria whose corresponding style will overrid the base style.
	/// </summary>
	public class StyleFilters
	{
		private ArrayList _filters = new ArrayList();

		public StyleFilters()
		{
		}

		/// <summary>
		/// Lets XmlSerializer write and read each untyped ArrayList item as a StyleFilter element.
		/// </summary>
		[XmlArrayItem(Type=typeof(StyleFilter))]
		public ArrayList Filters
		{get{return _filters;}set{_filters = value;}}

		public static StyleFilters LoadData(string fileName)
		{
			// Stays null when the name is empty or no file exists, so callers must handle a null
			// result.
			StyleFilters sF = null;
			if (fileName.Length > 0)
			{
				if (File.Exists(fileName) == true)
				{
					XmlSerializer sFSerial = new XmlSerializer(typeof(StyleFilters));
					XmlTextReader textReader = new XmlTextReader(fileName);
					// With DTDs prohibited and no resolver set, a file that contains a DTD makes
					// Deserialize throw rather than load external content.
					textReader.DtdProcessing = DtdProcessing.Prohibit;
					textReader.XmlResolver = null;
					sF = (StyleFilters)sFSerial.Deserialize(textReader);
					textReader.Close();
				}
			}
			return sF;
		}

		public static void SaveData(string fileName, StyleFilters filters)
		{
			if (fileName.Length > 0)
			{
				XmlSerializer sFSerial = new XmlSerializer(typeof(StyleFilters));
				// Creates the file or overwrites an existing one; an empty name skips saving
				// without any error.
				XmlTextWriter textWriter = new XmlTextWriter(fileName, System.Text.Encoding.Default);
				sFSerial.Serialize(textWriter, filters);
				textWriter.Close();
			}
		}
	}
}
