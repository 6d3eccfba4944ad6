namespace Syncfusion.ExcelRW.Parser.Biff_Records.Formula
{
	/// <summary>
	/// Summary description for AreaError3dPtg.
	/// </summary>
	[Syncfusion.Documentation.DocumentationExcludeAttribute]
	public class AreaError3dPtg
	{
		/// <summary>
		/// Has no state or behavior.
		/// </summary>
		public AreaError3dPtg()
		{
		}
	}
}
