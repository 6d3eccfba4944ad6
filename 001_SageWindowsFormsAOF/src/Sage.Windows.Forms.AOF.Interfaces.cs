/*
 * Pairs a native handle with an integer width, and declares a contract for choosing a Syncfusion
 * grid cell's style from its indexes and data row, column and table.
 */
using System;

namespace Sage.Windows.Forms.AOF
{
	public class ImageHolder
	{
		private IntPtr _imageHandle;
		private int _width = 0;

		public IntPtr ImageHandle
		{
			get { return _imageHandle; }
			set { _imageHandle = value; }
		}

		public int Width
		{
			get { return _width; }
			set { _width = value; }
		}	
	}

	public interface IStyleChooser
	{
			/// <summary>
			/// StyleInfo is passed by ref, so an implementation may replace the style object
			/// itself, not only change its properties.
			/// </summary>
			void ChooseStyle(Syncfusion.Windows.Forms.Grid.GridControlBase Grid, System.Collections.Hashtable columnLookup, System.Collections.ArrayList Styles, System.Collections.Hashtable waterMarks, int RowIndex, int ColIndex, ref Syncfusion.Windows.Forms.Grid.GridStyleInfo StyleInfo, System.Data.DataRow CurrentRow, System.Data.DataColumn CurrentColumn, System.Data.DataTable CurrentTable);
	}
}
