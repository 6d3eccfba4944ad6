using System.Windows.Forms;

namespace Sage.Windows.Forms.Shared
{
	public partial class DynamicToolTipAgent
	{
		/// <summary>
		/// Every control but a form can show a dynamic tooltip.
		/// </summary>
		public bool CanExtend(object extendee)
		{
			return extendee is Control && !(extendee is Form);
		}
	}
}
