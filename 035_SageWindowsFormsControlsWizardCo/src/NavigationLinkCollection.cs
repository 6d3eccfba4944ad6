using System.Collections;

namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// The links of the navigation bar, in the order they show.
	/// </summary>
	public class NavigationLinkCollection : CollectionBase
	{
		public NavigationLinkCollection()
		{
		}

		public NavigationLink this[int index]
		{
			get { return (NavigationLink)List[index]; }
		}

		public int Add(NavigationLink link)
		{
			return List.Add(link);
		}

		public int IndexOf(NavigationLink link)
		{
			return List.IndexOf(link);
		}
	}
}
