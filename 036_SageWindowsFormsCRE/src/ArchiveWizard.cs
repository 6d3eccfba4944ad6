using System;
using System.Runtime.InteropServices;
using System.Xml;
using System.Drawing;
using System.Windows.Forms;
using Sage.ApplicationServices.UI;
using System.Resources;
using System.Reflection;
using Sage.Diagnostics;
using Sage.Data.AOF;



namespace Sage.Windows.Forms.CRE
{
	/// <summary>
	/// ArchiveWizard COM Class in .NET implements the IArchiveWizard interface
	/// </summary>
	[ProgId("Sage.Windows.Forms.CRE.ArchiveWizard")]
	[Guid("28A0552B-1CCD-40cb-BB0F-33E39FDD103C")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComVisible(true)]
	public class ArchiveWizard : IArchiveWizard, ITSModalDialog, IDisposable
	{
		/// <summary>
		/// Extracts icons from the specified file.
		/// </summary>
		/// <param name="lpszFile">The file.</param>
		/// <param name="nIconIndex">Index of the icons.</param>
		/// <param name="phIconLarge">The array of large icons.</param>
		/// <param name="phIconSmall">The array of small icons.</param>
		/// <param name="nIcons">The icon count.</param>
		/// <returns></returns>
		[DllImport("Shell32", CharSet = CharSet.Auto)]
		extern  internal static int ExtractIconEx(
			[MarshalAs(UnmanagedType.LPTStr)]
			string lpszFile, int nIconIndex, IntPtr[] phIconLarge,
			IntPtr[] phIconSmall, int nIcons);

		/// <summary>
		/// Destroys the icon.
		/// </summary>
		/// <param name="phIcon">The icon to destroy.</param>
		/// <returns></returns>
		[DllImport("user32.dll", CharSet = CharSet.Auto)]
		extern internal static bool DestroyIcon(IntPtr phIcon);
		#region private members
		#region XML
		private XmlDocument _document = null;
		#endregion
		private Icon _icon = null;
		private IntPtr _hIcon = System.IntPtr.Zero;
		private string _titleText = string.Empty;
		private bool _disposed = false;
		#endregion

		private Sage.Data.AOF.IConnectionInfo _currentConnectionInfo = null;
		private int _clientWidth = 0;
		private int _clientHeight = 0;
		private int _minimumWidth = 0;
		private int _minimumHeight = 0;
		/// <summary>
		/// Initializes a new instance of the <see cref="ArchiveWizard"/> class.
		/// </summary>
		public ArchiveWizard()
		{
			ResourceManager resManager = new ResourceManager("Sage.Windows.Forms.CRE.StringTable", Assembly.GetExecutingAssembly());
			_titleText = resManager.GetString("DEFAULT_WINDOW_TITLE");
		}
		/// <summary>
		/// Releases unmanaged resources and performs other cleanup operations before the
		/// <see cref="ArchiveWizard"/> is reclaimed by garbage collection.
		/// </summary>
		~ArchiveWizard()
		{
			Dispose(false);
		}

		#region IArchiveWizard/ITSModalDialog Members
		#region Methods
		/// <summary>
		/// Shows the specified title text and icon.
		/// </summary>
		/// <returns></returns>
		public int Show()
		{
			return ShowDialog(new IntPtr(0));
		}
		/// <summary>
		/// Shows the specified title text and icon modally.
		/// </summary>
		/// <param name="parentHandle">The parent handle.</param>
		/// <returns></returns>
		public int ShowDialog(IntPtr parentHandle)
		{
			try
			{
				VerifyNotDisposed();
				// With no XML set the wizard is not shown and 0 is returned, the same as a cancel.
				if (_document == null)
				{
					return 0;
				}
				DialogResult result = DialogResult.None;
				ArchiveWizardForm form = new ArchiveWizardForm();
				form.Initialize(_document, _icon);

				form.Text = _titleText;
				// Both dimensions must be positive; otherwise the form keeps its own size. Zero
				// means not set.
				if ((_clientWidth > 0) && (_clientHeight > 0))
				{
					form.ClientSize = new System.Drawing.Size(_clientWidth, _clientHeight);
				}
				if ((_minimumWidth > 0) && (_minimumHeight > 0))
				{
					form.MinimumSize = new System.Drawing.Size(_minimumWidth, _minimumHeight);

				}
				// A null connection leaves the form's CurrentConnection untouched.
				if (_currentConnectionInfo != null)
				{
					form.CurrentConnection = _currentConnectionInfo;
				}
				if (parentHandle == System.IntPtr.Zero)
				{
					result = form.ShowDialog();
				}
				else
				{
					// Control.FromHandle returns null for a window that is not a Windows Forms
					// control, and the dialog then has no owner.
					Control parent = Control.FromHandle(parentHandle);
					result = form.ShowDialog(parent);
				}
				// Only OK counts as finished; cancel, close or any other result gives 0.
				return (result == DialogResult.OK) ? 1 : 0;
			}
			catch (Exception exception)
			{
				// The error is logged and rethrown so the COM caller still receives the failure.
				ErrorTrace.WriteLine(this, exception.Message);
				throw;
			}
		}
		#endregion
		#region Properties
		/// <summary>
		/// Gets or sets the text.
		/// </summary>
		/// <value>The text.</value>
		public string Text
		{
			get
			{
				return _titleText;
			}
			set
			{
				_titleText = value;
			}
		}

		/// <summary>
		/// Sets the XML.
		/// </summary>
		/// <value>The XML.</value>
		public string XML
		{
		set
			{
				try
				{
					// The previous document is discarded before parsing, even when parsing fails.
					_document = null;
					_document = new XmlDocument();
					_document.LoadXml(value);
				}
				catch (Exception exception)
				{
					ErrorTrace.WriteLine(this, exception.Message);
					throw;
				}
			}
		}

		/// <summary>
		/// Sets the icon.
		/// </summary>
		/// <param name="module">The module.</param>
		/// <param name="resourceID">The resource ID.</param>
		public void SetIcon(string module, int resourceID)
		{
			try
			{
				//NOTE:
				//Desktop sends the resource ID as a negative
				resourceID *= -1;
				SetIconWithIndex(module, resourceID);
			}
			catch (Exception exception)
			{
				ErrorTrace.WriteLine(this, exception.Message);
				throw;
			}
		}
		/// <summary>
		/// Sets the icon with index.
		/// </summary>
		/// <param name="module">The module.</param>
		/// <param name="iconIndex">Index of the icon.</param>
		public void SetIconWithIndex(string module, int iconIndex)
		{
			try
			{
				VerifyNotDisposed();

				//Release any previously loaded icon
				_icon = null;
				// The previous handle is destroyed before a new one is extracted so repeated calls
				// don't accumulate handles.
				if (_hIcon != System.IntPtr.Zero)
				{
					DestroyIcon(_hIcon);
					_hIcon = System.IntPtr.Zero;
				}

				//Extract icons array.
				IntPtr[] hIconEx = new IntPtr[1] { IntPtr.Zero };

				// Only the small icon is requested (large array is null), one icon at most; if
				// none is found the slot stays zero and no icon is set.
				ExtractIconEx(module, iconIndex, null, hIconEx, 1);

				if (hIconEx[0] != System.IntPtr.Zero)
				{
					_hIcon = hIconEx[0];
					// Icon.FromHandle does not take ownership of the handle, so _hIcon is kept and
					// destroyed separately in Dispose.
					_icon = Icon.FromHandle(_hIcon);
				}
			}
			catch (Exception exception)
			{
				ErrorTrace.WriteLine(this, exception.Message);
				throw;
			}
		}

		/// <summary>
		/// Sets the Current connection
		/// </summary>
		/// <param name="currentConnectionInfo"></param>
		public void SetCurrentConnection(object currentConnectionInfo)
		{
			// Throws InvalidCastException if the object does not implement IConnectionInfo; null
			// is stored as null.
			_currentConnectionInfo = (Sage.Data.AOF.IConnectionInfo)currentConnectionInfo;
		}

		/// <summary>
		/// Set client area of the dialog. This is the active work area on the screen for the dialog
		/// </summary>
		/// <param name="width"></param>
		/// <param name="height"></param>
		public void SetClientSize(int width, int height)
		{
			// Values are only stored here and applied on the next ShowDialog.
			_clientWidth = width;
			_clientHeight = height;
		}

		/// <summary>
		/// Sets the minimum dialog size to prevent the user from resizing the box too small
		/// </summary>
		/// <param name="width"></param>
		/// <param name="height"></param>
		public void SetMinimumSize(int width, int height)
		{
			_minimumWidth = width;
			_minimumHeight = height;
		}

		/// <summary>
		/// Performs appropriate disposal when done.
		/// </summary>
		public void Dispose()
		{
			// Repeated Dispose calls do nothing after the first.
			if (!_disposed)
			{
				Dispose(true);
				_disposed = true;
				GC.SuppressFinalize(this);
			}
		}

		/// <summary>
		/// Dispose resources
		/// </summary>
		/// <param name="disposing">true only when called by Dispose(), false when called by finalizer</param>
		private void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (_icon != null)
				{
					_icon.Dispose();
					_icon = null;
				}
			}
			// The native handle is released on both the Dispose and finalizer paths; the managed
			// Icon is touched only when disposing.
			if (_hIcon != System.IntPtr.Zero)
			{
				DestroyIcon(_hIcon);
				_hIcon = System.IntPtr.Zero;
			}
		}

		/// <summary>
		/// Verifies the object has not been disposed.
		/// </summary>
		private void VerifyNotDisposed()
		{
			if (_disposed)
			{
				throw new ObjectDisposedException(GetType().Name);
			}
		}
		#endregion
        #endregion
	}
}
