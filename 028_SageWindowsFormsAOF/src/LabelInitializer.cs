using System;
using System.Windows.Forms;

using Sage.Data.CRE;
using Sage.Business.CRE;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Summary description for LabelInitializer.
	/// </summary>
	internal class LabelInitializer : IControlInitializer
	{
		#region IControlInitializer Members
		public bool Initialize(object c, IDataField field, FormattingService services)
		{
			// Only captioned controls are handled; a missing field keeps the design-time text,
			// which still goes through description replacement.
			if (!(c is Label) && !(c is CheckBox) && !(c is RadioButton) && !(c is GroupBox))
				return false;

			if (field != null)
				((Control)c).Text = field.FieldDescription;

			((Control)c).Text = services.ReplaceRawDescriptions(((Control)c).Text);

			// Capitalize only the first letter of the labels - People wanted to retain acronyms capitalization
			if (((Control)c).Text.Length != 0)
			{
				((Control)c).Text = 
					string.Format("{0}{1}", ((Control)c).Text.Substring(0, 1).ToUpper(), 
					((Control)c).Text.Substring(1));
			}
			return true;
		}
		#endregion
	}
}
