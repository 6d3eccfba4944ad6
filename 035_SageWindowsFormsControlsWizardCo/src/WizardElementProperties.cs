/*
 * Holds the design-time settings of one wizard element and builds the element object from them on
 * demand. Title, description, class and assembly names are kept in fields, while the navigation
 * properties read and write a NavigationLink created on first access. ElementObject loads the
 * class named by ElementFullClassName from AssemblyName through TypeReader and TypeFactory, caches
 * it and copies its Description. Properties marked Browsable(false) are hidden from the property
 * grid and set from code.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Sage.Activation;
using Sage.Configuration;

namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// Summary description for WizardElementProperties.
	/// </summary>
	[ToolboxItem( false), DesignTimeVisible(false)]
	public class WizardElementProperties : System.ComponentModel.Component
	{
		const string WIZ_ELEMENT_CATEGORY = "Wizard Element Properties";
		#region Private members
		private string	_sTitle = "";
		private string	_sDescription = "";
		private object	_objElement = null;
		private GlobalEnums.ActiveElementEnum _eActiveElement = GlobalEnums.ActiveElementEnum.Enable;
		private string	_sElementClass = "";
		private string	_sAssemblyName = "";
		private NavigationLink _objNavigationLinks = null;
		#endregion
		public WizardElementProperties( )
		{
		}
		/// <summary>
		/// RefreshProperties.All makes the designer reread every property after a change, so a
		/// value that one setter copies into another, such as ParentLinkText from LinkText, shows
		/// at once.
		/// </summary>
		[RefreshProperties(RefreshProperties.All)]
		[Description("Navigation level of the element. True if SubLevel Element, false if Main level Element. ParentLinkText property should be specified is true." )]
		[Category(WIZ_ELEMENT_CATEGORY)]
		public bool SubLevelElement
		{
			get
			{
				return NavigationLinkObject.SubLevelElement;
			}
			set
			{
				NavigationLinkObject.SubLevelElement = value;
			}
		}
		[RefreshProperties(RefreshProperties.All)]
		[Description("Title of the Content area. Not required if the Element is non UI and will be ignored" )]
		[Category(WIZ_ELEMENT_CATEGORY)]
		public string ElementTitle
		{
			get
			{
				return _sTitle;
			}
			set
			{
				_sTitle = value;
			}
		}
		[Browsable(false)]
		public string ElementDescription
		{
			get
			{
				return _sDescription;
			}
			set
			{
				_sDescription = value;
			}
		}
		[Description("Navigation text to display for parent navigation level. Ignored if Navigation level is the main level")]
		[RefreshProperties(RefreshProperties.All)]
		[Category(WIZ_ELEMENT_CATEGORY)]
		public string ParentLinkText
		{
			get
			{
				return NavigationLinkObject.ParentLinkText;
			}
			set
			{
				NavigationLinkObject.ParentLinkText = value;
			}
		}
		[Description("Navigation text to display for current element." )]
		[Category(WIZ_ELEMENT_CATEGORY)]
		[RefreshProperties(RefreshProperties.All)]
		public string LinkText
		{
			get
			{
				return NavigationLinkObject.LinkText;
			}
			set
			{
				NavigationLinkObject.LinkText = value;
				// Example: with ParentLinkText blank or only spaces, setting LinkText to "Options"
				// sets both to "Options"; a non-blank ParentLinkText is kept.
				if( NavigationLinkObject.ParentLinkText.Trim().Length == 0)
				{
					NavigationLinkObject.ParentLinkText = value;
				}
			}
		}

		[RefreshProperties(RefreshProperties.All)]
		[Description("Full name of the class( Namespace + Class name ). Value for this property is required" )]
		[Category(WIZ_ELEMENT_CATEGORY)]
		public string ElementFullClassName
		{
			get
			{
				return _sElementClass;
			}
			set
			{
				_sElementClass = value;
			}
		}

		[Description("Name of the assembly with extension and without the path, Value for this property is required" )]
		[Category(WIZ_ELEMENT_CATEGORY)]
		[RefreshProperties(RefreshProperties.All)]
		[Editor(typeof(FileNameEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public string AssemblyName
		{
			get
			{
				return _sAssemblyName;
			}
			set
			{
				_sAssemblyName = Path.GetFileName( value);
			}
		}
		[Browsable(false)]
		public GlobalEnums.ActiveElementEnum ActiveElement
		{
			get
			{
				return _eActiveElement;
			}
			set
			{
				_eActiveElement = value;
				// Dirty for the case when WizardPanel control gets disabled
				// and the element hides the control 
				//
				if( value != GlobalEnums.ActiveElementEnum.NotAvailable)
				{
					// Enable gives an enabled link and every other value but NotAvailable disables
					// it; NotAvailable leaves LinkEnabled unchanged.
					NavigationLinkObject.LinkEnabled = value == GlobalEnums.ActiveElementEnum.Enable ?
															true : false;
				}
			}
		}
		[Browsable(false)]
		public NavigationLink NavigationLinkObject
		{
			get
			{
				if( _objNavigationLinks == null)
				{
					_objNavigationLinks = new NavigationLink();
				}
				return _objNavigationLinks;
			}
		}
		#region UI Intialization

		/// <summary>
		/// The first successful call fixes the object: later calls return the cached instance and
		/// ignore their working set. A failed creation leaves _objElement null, so the next call
		/// tries again. The cast to IElement throws InvalidCastException if the created type does
		/// not implement it.
		/// </summary>
		public object ElementObject( object objWorkingSet)
		{
            if (_objElement == null)
            {
                _objElement = CreateElementObject(objWorkingSet);
                if (_objElement != null)
                {
                    ElementDescription = ((IElement)_objElement).Description;
                }
            }
			return _objElement;
		}

		/// <summary>
		/// If this is the first call, the element is created with a null working set.
		/// </summary>
		public object ElementObject()
		{
			return ElementObject( null);
		}

		/// <summary>
		/// A null result from a failed creation stays null through the cast.
		/// </summary>
		public IElement GetIElementObject( object objWorkingSet)
		{
			return ( IElement)ElementObject( objWorkingSet);
		}

		public IElement GetIElementObject()
		{
			return ( IElement)ElementObject( );
		}

		private object CreateElementObject(object objWorkingSet)
		{
			object oRtnValue = null;
			TypeReader  tr ;
			TypeFactory tf;

			try
			{
				// ElementFullClassName and AssemblyName must be set before the first ElementObject
				// call; the working set goes to the factory as the only item of the argument
				// array.
				tr = new Sage.Activation.TypeReader( ElementFullClassName, AssemblyName, Paths.ResolveUrl( "tsPath://Shared/"));
				tf = new TypeFactory( tr);
				oRtnValue = tf.GetObject( new object[] { objWorkingSet });
			}
			catch( System.Exception  ex)
            {
                // Any exception from loading or creating is shown to the user as a message box and
                // reported to the caller as null instead of being rethrown.
                MessageBox.Show(ex.Message);
                return null;
            }
			return oRtnValue;
		}
		#endregion
	}
}
