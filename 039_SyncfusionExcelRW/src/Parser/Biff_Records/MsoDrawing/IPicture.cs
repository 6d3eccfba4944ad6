using System.Drawing;

namespace Syncfusion.ExcelRW.Parser.Biff_Records.MsoDrawing
{
	/// <summary>
	/// Summary description for IPicture.
	/// </summary>
	[Syncfusion.Documentation.DocumentationExcludeAttribute]
	public interface IPicture
	{
		/// <summary>
		/// Read-only here; implementations decide how the bitmap is stored.
		/// </summary>
		Bitmap	Picture { get;}
	}
}
