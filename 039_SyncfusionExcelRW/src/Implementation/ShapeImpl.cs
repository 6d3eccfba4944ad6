namespace Syncfusion.ExcelRW.Implementation {

using System;
using System.Text;
using System.Drawing;

using Syncfusion.ExcelRW.Parser.Biff_Records;
using Syncfusion.ExcelRW.Parser.Biff_Records.ObjRecords;
using Syncfusion.ExcelRW.Parser.Biff_Records.MsoDrawing;
using Syncfusion.ExcelRW.Implementation.Collections;
using Syncfusion.Documentation;

	/// <summary>
	/// Implements behavior of Shape class.
	/// </summary>
	[DocumentationExcludeAttribute]
	public class ShapeImpl : CommonObject, IShape, IParentApplication, IDisposable 
	{

		#region Fields

		/// <summary>
		/// The container this shape was parsed from; Serialize writes it back unchanged for shapes
		/// that are not pictures.
		/// </summary>
		private MsofbtSpContainer m_record;
		private MsofbtBSE	m_picture;
		private WorkbookImpl	m_book;
		private uint	m_uiBlipId;
		private string	m_strName = string.Empty;
		private ExcelShapeType	m_shapeType;
		private string	m_strAlternativeText = string.Empty;
		private string	m_strBlipFileName;
		private OBJRecord	m_object;
		private Rectangle	m_rectShape;
		private MsofbtSp	m_shape;
		private MsofbtClientAnchor	m_clientAnchor;

		/// <summary>
		/// Owns CurrentShapeId, which Serialize advances once per shape.
		/// </summary>
		private ShapesCollection m_shapes;

		#endregion

		#region Constructors and Destructors

		/// <summary>
		/// Creates instance of this class.
		/// </summary>
		/// <param name="application">Application of the shape.</param>
		/// <param name="parent">Parent Worksheet.</param>
		public ShapeImpl(IApplication application, object parent)
			: base(application, parent)
		{
			// Both parents are required; a shape created outside a workbook's shapes collection
			// throws here.
			SetParents();
		}

		/// <summary>
		/// Creates instance of this class.
		/// </summary>
		/// <param name="application">Application of the shape.</param>
		/// <param name="parent">Parent Worksheet.</param>
		/// <param name="records">An array that represents MsoRecord.</param>
		/// <param name="index">Position of mso records.</param>
		public ShapeImpl(IApplication application, object parent, MsoBase[] records, int index)
			:this(application, parent)
		{
			m_record = (MsofbtSpContainer) records[index];
			ParseRecord();
		}

		/// <summary>
		/// Creates instance of this class.
		/// </summary>
		/// <param name="application">Application of the shape.</param>
		/// <param name="parent">Parent Worksheet.</param>
		/// <param name="container">MsofbtSpContainer record.</param>
		public ShapeImpl(IApplication application, object parent, MsofbtSpContainer container)
			:this(application, parent)
		{
			m_record = container;
			ParseRecord();
		}

		#endregion

		#region Methods

		/// <summary>
		/// Parses inner records.
		/// </summary>
		private void ParseRecord()
		{
			// Starts as Unknown and becomes Picture only when a blip option is found.
			m_shapeType = ExcelShapeType.Unknown;

			// Subrecords are handled in stored order, so a later option of the same kind
			// overwrites an earlier value.
			foreach (MsoBase subRecord in m_record.Items)
			{
				switch(subRecord.MsoRecordType)
				{
					case MsoRecords.msofbtOPT:           //options
						ParseOptions((MsofbtOPT) subRecord);
						break;

					case MsoRecords.msofbtSp:				//shape				
						ParseShape((MsofbtSp) subRecord);
						break;

					case MsoRecords.msofbtClientAnchor:
						ParseClientAnchor((MsofbtClientAnchor) subRecord);
						break;

					case MsoRecords.msofbtSpgr:				//shape group
						ParseShapeGroup((MsofbtSpgr) subRecord);
						break;

					case MsoRecords.msofbtSpgrContainer:	//shape group container
						ParseShapeGroupContainer((MsofbtSpgrContainer) subRecord);
						break;

					case MsoRecords.msofbtChildAnchor:		//child anchor
						ParseChildAnchor((MsofbtChildAnchor) subRecord);
						break;

					case MsoRecords.msofbtClientData:		//client data
						ParseClientData((MsofbtClientData) subRecord);
						break;
				}					
			}
		}
		
		/// <summary>
		/// Parses options.
		/// </summary>
		/// <param name="options">Group of options.</param>
		private void ParseOptions(MsofbtOPT options)
		{
			foreach(MsofbtOPT.FOPTE property in options.Properties)
			{
				ParseOption(property);
			}
		}
		
		/// <summary>
		/// Parses one option.
		/// </summary>
		/// <param name="option">One option</param>
		private void ParseOption(MsofbtOPT.FOPTE option)
		{
			switch(option.Id)
			{

				case MsoOptions.BlipId:
					ParseBlipId(option);
					break;

				case MsoOptions.BlipName:
					ParseBlipName(option);
					break;
			}
		}

		/// <summary>
		/// Parses shape.
		/// </summary>
		/// <param name="shapeRecord">An instance of Mso shape record.</param>
		private void ParseShape(MsofbtSp shapeRecord)
		{
			m_shape = (MsofbtSp)shapeRecord.Clone();
		}

		/// <summary>
		/// Parses client anchor.
		/// </summary>
		/// <param name="clientAnchor"></param>
		private void ParseClientAnchor(MsofbtClientAnchor clientAnchor)
		{
			m_clientAnchor = (MsofbtClientAnchor)clientAnchor.Clone();
		}
		
		/// <summary>
		/// Parses client data.
		/// </summary>
		/// <param name="clientData"></param>
		private void ParseClientData(MsofbtClientData clientData)
		{
			m_object = clientData.ObjectRecord;
		}

		/// <summary>
		/// Looks up and caches the owning workbook and shapes collection, which picture lookup and
		/// serialization depend on.
		/// </summary>
		private void SetParents()
		{
			object parent = FindParent(typeof(WorkbookImpl));
			if (parent == null)
			{
				throw new ArgumentNullException("Can't find parent workbook");
			}
			m_book = (WorkbookImpl)parent;

			parent = FindParent(typeof(ShapesCollection));
			if (parent == null)
			{
				throw new ArgumentNullException("Can't find parent shapes collection");
			}

			this.m_shapes = (ShapesCollection)parent;
		}

		private void ParseBlipId(MsofbtOPT.FOPTE option)
		{
			if (option.Id != MsoOptions.BlipId)
			{ 
				throw new ArgumentOutOfRangeException("BlipId option expected");
			}
			// Blip ids are 1-based, so id 3 maps to m_book.Pictures[2]. An id of 0 wraps to
			// uint.MaxValue when 1 is subtracted.
			m_uiBlipId = option.UInt32Value;

			m_shapeType = ExcelShapeType.Picture;

			m_picture = m_book.Pictures[m_uiBlipId - 1];
		}

		private void ParseBlipName(MsofbtOPT.FOPTE option)
		{
			if (option.Id != MsoOptions.BlipName)
			{
				throw new ArgumentOutOfRangeException("BlipName option expected");
			}

			m_shapeType = ExcelShapeType.Picture;

			// The name is stored as UTF-16 bytes, so 10 bytes give a 5-character file name.
			if (option.AdditionalData != null)
			{
				m_strBlipFileName = Encoding.Unicode.GetString(option.AdditionalData);
			}
		}

		private void ParseShapeGroup(MsofbtSpgr shapeGroup)
		{
		}
		
		private void ParseShapeGroupContainer(MsofbtSpgrContainer subRecord)
		{			
		}

		private void ParseChildAnchor(MsofbtChildAnchor childAnchor)
		{
			// FromLTRB gives Width = Right - Left; for example Left 10 and Right 60 give a width
			// of 50.
			m_rectShape = Rectangle.FromLTRB(childAnchor.Left, childAnchor.Top, childAnchor.Right, childAnchor.Bottom);
		}

		private void ParseCmoSubRecord(ftCmo cmo)
		{
			TObjType	objectType = cmo.ObjectType;
			switch(objectType)
			{
				case TObjType.otPicture:
					m_shapeType = ExcelShapeType.Picture;
					break;

			}
		}

		#endregion

		#region IShape Members

		/// <summary>
		/// Gets or sets height of the shape.
		/// </summary>
		public int Height
		{
			get 
			{
				return 0;
			}
			set 
			{
			}
		}

		/// <summary>
		/// Returns id of the shape.
		/// </summary>
		public int Id
		{
			get 
			{
				return 0;
			}
		}

		/// <summary>
		/// Gets or sets left coordinate pof the shape.
		/// </summary>
		public int Left
		{
			get 
			{				
				return 0;
			}
			set 
			{
			}
		}

		/// <summary>
		/// Sets or returns name of the shape.
		/// </summary>
		public string Name
		{
			get 
			{
				return m_strName;
			}
			set 
			{
				m_strName = value;
			}
		}

		/// <summary>
		/// Gets or sets top coordinate pof the shape.
		/// </summary>
		public int Top
		{
			get 
			{				
				return 0;
			}
			set 
			{
			}
		}

		/// <summary>
		/// Gets or sets width of the shape.
		/// </summary>
		public int Width
		{
			get 
			{
				return 0;
			}
			set 
			{
			}
		}
		
		/// <summary>
		/// Specifies shap type.
		/// </summary>
		public ExcelShapeType ShapeType
		{
			get
			{
				return m_shapeType;
			}
			set
			{
				m_shapeType = value;
			}
		}
		
		/// <summary>
		/// Returns the top left cell of the shape.
		/// </summary>
		public IRange TopLeftCell
		{
			get
			{
				return null;
			}
		}

		/// <summary>
		/// Returns the bottom right cell of the shape.
		/// </summary>
		public IRange BottomRightCell
		{
			get
			{
				return null;
			}
		}

		/// <summary>
		/// Returns if the shape is visible.
		/// </summary>
		public bool Visible
		{
			get
			{
				return false;
			}
			set
			{
			}
		}

		/// <summary>
		/// Gets or sets alt text for the shape ( for Accessibility ).
		/// </summary>
		public string AlternativeText
		{
			get 
			{
				return m_strAlternativeText;
			}
			set 
			{
				m_strAlternativeText = value;
			}
		}
		
		/// <summary>
		/// Returns shape bounds.
		/// </summary>
		public Rectangle ShapeRectangle
		{
			get 
			{
				return m_rectShape;
			}
			set 
			{
				m_rectShape = value;
			}
		}
		
		/// <summary>
		/// Return of this shape as bitmap.
		/// </summary>
		public System.Drawing.Bitmap Bitmap
		{
			get 
			{
				// The type check comes first so that non-picture shapes report the type error
				// rather than a missing picture.
				if (ShapeType != ExcelShapeType.Picture)
				{
					throw new ArgumentOutOfRangeException("This is not picture shape");
				}
				if (m_picture == null)
				{
					throw new ArgumentNullException("Picture");
				}
				if (m_picture.PictureRecord is MsoBitmapPicture)
				{
					return ((MsoBitmapPicture) m_picture.PictureRecord).Picture;
				}
				throw new FormatException("Unknown picture format");
			}
			set 
			{
				if (value == null)
				{
					throw new ArgumentNullException("value");
				}

				// A picture in another format is replaced with an empty bitmap picture before the
				// new bitmap is set. m_picture must already be set by a blip id.
				if (!(m_picture.PictureRecord is MsoBitmapPicture))
				{
					m_picture.PictureRecord = new MsoBitmapPicture(null);
				}
				MsoBitmapPicture bmpPic = (MsoBitmapPicture) m_picture.PictureRecord;
				bmpPic.Picture = value;
			}
		}

		/// <summary>
		/// Gets or sets file name of this shape.
		/// </summary>
		public string FileName
		{
			get 
			{
				return m_strBlipFileName;
			}
			set 
			{
				m_strBlipFileName = value;
			}
		}
		#endregion

		#region IParentApplication Members

		new public void Dispose()
		{
			base.Dispose();
		}

		#endregion
		
		#region Methods

		/// <summary>
		/// Serializes records to recordCollection.
		/// </summary>
		/// <param name="spgrContainer">Group container to add record to.</param>
		public void Serialize(MsofbtSpgrContainer spgrContainer)
		{
			// Both counters advance for every shape, whatever its type, keeping ids in step with
			// the number of shapes written.
			++this.m_shapes.CurrentShapeId;
			++this.m_book.CurrentObjectId;
			switch(m_shapeType)
			{
				case ExcelShapeType.Picture:
					SerializePicture(spgrContainer);
					break;
				default:
					spgrContainer.AddItem(m_record);
					break;
			}			
		}
		
		/// <summary>
		/// Serializes picture to records collection.
		/// </summary>
		/// <param name="spgrContainer">Group container to add record to.</param>
		public void SerializePicture(MsofbtSpgrContainer spgrContainer)
		{
		}
		#endregion

		
		#region Properties

		/// <summary>
		/// Gets or sets BlipId for this shape.
		/// </summary>
		public uint BlipId
		{
			get
			{
				return m_uiBlipId;
			}
			set
			{
				m_uiBlipId = value;
				// Setting the id also rebinds the picture, using the same 1-based lookup as
				// parsing.
				m_picture = m_book.Pictures[value - 1];
			} 
		}
		#endregion
	}
}
