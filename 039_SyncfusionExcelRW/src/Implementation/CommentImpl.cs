using System;
using System.Collections;

using Syncfusion.ExcelRW.Parser;
using Syncfusion.ExcelRW.Parser.Biff_Records;
using Syncfusion.ExcelRW.Parser.Biff_Records.ObjRecords;
using Syncfusion.ExcelRW.Parser.Biff_Records.MsoDrawing;
using Syncfusion.ExcelRW.Implementation;
using Syncfusion.Documentation;

namespace Syncfusion.ExcelRW.Implementation
{
	/// <summary>
	/// Represents one comment.
	/// </summary>
	[DocumentationExcludeAttribute]
	public class CommentImpl : CommonObject, IComment
	{
		#region Fields
		/// <summary>
		/// A comment is held as these seven records together; the parse methods fill all of them
		/// from one record array.
		/// </summary>
		NoteRecord		m_Note;
		MSODrawingRecord m_msoDrawing1;
		OBJRecord		m_OBJ;
		MSODrawingRecord m_msoDrawing2;
		TextObjectRecord m_TextObject;
		ContinueRecord	 m_Continue1;
		ContinueRecord	 m_Continue2;
		
		#endregion		

		#region IComment Members

		/// <summary>
		/// Gets author of this comment.
		/// </summary>
		public string Author
		{
			get 
			{
				// Null until a matching NoteRecord is found, so this throws when ParseFromMSO
				// finds no note with the same object id.
				return m_Note.AuthorName;
			}
		}
		
		/// <summary>
		/// Specifies the visibility of this comment.
		/// </summary>
		public bool Visible
		{
			get
			{
				return m_Note.IsVisible;
			}
			set
			{
				m_Note.IsVisible = value;
			}
		}
						
		#endregion
		#region Constructors
			
		/// <summary>
		/// Initializes a new instance of the <see cref="CommentImpl"/> class.
		/// </summary>
		/// <param name="application">Parent application.</param>
		/// <param name="parent">Parent object.</param>
		public CommentImpl(IApplication application,object parent) : base(application, parent) 
		{			
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="CommentImpl"/> class.
		/// </summary>
		/// <param name="application">Parent application.</param>
		/// <param name="parent">Parent object.</param>
		/// <param name="reader">BiffReader of Excel file.</param>
		private CommentImpl(IApplication application, object parent, BiffReader reader) : this( application, parent) 
		{			
			Parse(reader);
		}

		/// <summary>
		/// Constructor for Comment object. As position specified MsoDrawingRecord or NoteRecord can be pointed.
		/// </summary>
		/// <param name="application">Parent application</param>
		/// <param name="parent">Parent object.</param>
		/// <param name="data">An array of biff records.</param>
		/// <param name="position">Current position.</param>
		public CommentImpl(IApplication application, object parent, BiffRecordRaw[] data, int position):this( application, parent) 
		{		
			// Either record type may start a comment, so the constructor accepts both and finds
			// the rest of the group from it.
			if (data[position].TypeCode == TBIFFRecord.MSODrawing)
			{
				ParseFromMSO(data, position);
				return;
			}
			if (data[position].TypeCode == TBIFFRecord.Note)
			{
				ParseFromNote(data, position);
				return;
			}
			// Any other record at position is rejected so no field is left half filled from an
			// unrelated record.
			throw new ArgumentException("Position does not points at MSODrawingRecord or NoteRecord");
		}

		/// <summary>
		/// Constructor for Comment object. As position specified MsoDrawingRecord or NoteRecord can be pointed.
		/// </summary>
		/// <param name="application">Parent application</param>
		/// <param name="parent">Parent object.</param>
		/// <param name="data">An array of biff records.</param>
		/// <param name="position">Current position.</param>
		public CommentImpl(IApplication application, object parent, ArrayList data, int position)
			:this(application, parent, (BiffRecordRaw[])data.ToArray(typeof(BiffRecordRaw)), position) 
		{						
		}
		#endregion
		#region Methods
		/// <summary>
		/// Parse comment from BiffReader.
		/// </summary>
		/// <param name="reader"></param>
		protected void Parse(BiffReader reader)
		{			
		}
			
		/// <summary>
		/// Parse comment from array of biff record beginning with 
		/// MsoDrawing record.
		/// </summary>
		/// <param name="data">An array of biff records.</param>
		/// <param name="position">Current position.</param>
		protected void ParseFromMSO(BiffRecordRaw[] data, int position)
		{			
			// Assumes the fixed order drawing, OBJ, drawing, text object, continue, continue; any
			// other order throws InvalidCastException here.
			m_msoDrawing1 = (MSODrawingRecord) data[position];
			m_OBJ = (OBJRecord) data[position + 1];
			m_msoDrawing2 = (MSODrawingRecord) data[position + 2];
			m_TextObject = (TextObjectRecord) data[position + 3];
			m_Continue1 = (ContinueRecord) data[position + 4];
			m_Continue2 = (ContinueRecord) data[position + 5];
			//Searches for corresponding NoteRecord.
			for (int i = position + 6; i < data.Length; i++)
			{
				if (data[i].TypeCode == TBIFFRecord.Note)
				{
					NoteRecord	note = (NoteRecord) data[i];
					// The first subrecord of OBJ is taken to be the common object data, whose ID
					// pairs the drawing group with its note.
					int	iObjId = ((ftCmo) m_OBJ.Records[0]).ID;
					if (iObjId == note.ObjId)
					{
						m_Note = note;
						return;
					}
				}
			}			
		}
			
		/// <summary>
		/// Parse comment from array of biff record beginning with
		/// Note record.
		/// </summary>
		/// <param name="data">An array of biff records.</param>
		/// <param name="position">Current position.</param>
		protected void ParseFromNote(BiffRecordRaw[] data, int position)
		{			
			m_Note = (NoteRecord) data[position];
			// The OBJ record may come before or after the note, so the whole array is searched
			// from the start.
			for (int i = 0; i < data.Length; i++)
			{
				if (data[i].TypeCode == TBIFFRecord.OBJ)
				{
					OBJRecord	obj = (OBJRecord) data[i];
					int	iObjId = ((ftCmo) obj.Records[0]).ID;
					if (iObjId == m_Note.ObjId)
					{
						// Records are read relative to the matching OBJ: one drawing before it and
						// four records after. An OBJ at index 0 or near the end throws
						// IndexOutOfRangeException.
						m_msoDrawing1 = (MSODrawingRecord) data[i - 1];
						m_msoDrawing2 = (MSODrawingRecord) data[i + 1];
						m_TextObject = (TextObjectRecord) data[i + 2];
						m_Continue1 = (ContinueRecord) data[i + 3];
						m_Continue2 = (ContinueRecord) data[i + 4];
						// With no matching OBJ, every field except m_Note stays null.
						return;
					}
				}
			}
		}

		/// <summary>
		/// Serializes comment records.
		/// </summary>
		/// <param name="records">Records collection to add records to.</param>
		public void Serialize(OffsetArrayList records)
		{
		}
		#endregion
	}
}
