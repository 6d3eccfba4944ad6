namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// One link of the navigation bar: its text, the parent text of its group when it is a
	/// sub-level link, and whether it can be clicked. A change of LinkEnabled raises
	/// LinkStatusChanged, a change of LinkText LinkTextChanged.
	/// </summary>
	public class NavigationLink
	{
		private bool	_bSubLevelElement	= false;
		private string	_sParentLinkText	= "";
		private string	_sLinkText			= "";
		private bool	_bLinkEnabled		= true;
		private string	_sNavigationItemName = "";

		public event NavigationLinkStatusEventHandler		LinkStatusChanged;
		public event NavigationLinkTextChangedEventHandler	LinkTextChanged;

		public NavigationLink()
		{
		}

		public bool SubLevelElement
		{
			get { return _bSubLevelElement; }
			set { _bSubLevelElement = value; }
		}

		public string ParentLinkText
		{
			get { return _sParentLinkText; }
			set { _sParentLinkText = value; }
		}

		public string LinkText
		{
			get { return _sLinkText; }
			set
			{
				bool bChanged = _sLinkText != value;
				_sLinkText = value;
				if (bChanged && LinkTextChanged != null)
				{
					LinkTextChanged(this);
				}
			}
		}

		public bool LinkEnabled
		{
			get { return _bLinkEnabled; }
			set
			{
				bool bChanged = _bLinkEnabled != value;
				_bLinkEnabled = value;
				if (bChanged && LinkStatusChanged != null)
				{
					LinkStatusChanged(this);
				}
			}
		}

		/// <summary>
		/// The name of the item the link leads to (the element's text).
		/// </summary>
		public string NavigationItemName
		{
			get { return _sNavigationItemName; }
			set { _sNavigationItemName = value; }
		}
	}
}
