/*
 * Provides static helpers: one passes text through FormattingService.ReplaceDescriptions and
 * returns the input unchanged if that throws; the other builds a folder path under common
 * application data.
 */
using System;

namespace Sage.Business.CRE
{
	public class GlobalUtilities
	{
		public static string ReplaceCustomTokens(string sRawText)
		{
			try
			{
				FormattingService s = new FormattingService();
				sRawText = s.ReplaceDescriptions(sRawText);
			}
			catch
			{
			}
			return sRawText;
		}

		public static string TextServicesPath
		{
			get
			{
				return string.Format("{0}\\ExampleVendor\\Utilities\\", System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData));
			}
		}
	}
}
