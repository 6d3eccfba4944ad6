/*
 * Acts as the MSHTML host UI handler for an AxWebBrowser, letting the host turn off the 3D border
 * and the scroll bars. Both properties set or clear bits in _uiFlags, and GetHostInfo hands those
 * bits to the browser, so a change only shows after a refresh. On every DocumentComplete the
 * handler registers itself with the loaded document, and the first completion also triggers one
 * refresh so the flags apply.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using mshtml;
using AxSHDocVw;

namespace Sage.Windows.Forms.Shared
{
	[CLSCompliant(false)]
	public class BrowserHostUIHandler: IDocHostUIHandler
	{
		private const int      	S_OK = 0;
		private const int       S_FALSE = 1;
		private AxWebBrowser	_browser = null;
		/// <summary>
		/// DOCHOSTUIFLAG bits reported by GetHostInfo. It starts at zero, so the border and scroll
		/// bars show until a property turns them off.
		/// </summary>
		DOCHOSTUIFLAG			_uiFlags = 0;
		/// <summary>
		/// Stays false until the first DocumentComplete. Until then, property changes only update
		/// _uiFlags and issue no refresh.
		/// </summary>
		private bool			_bInitialized = false;

		public BrowserHostUIHandler(AxWebBrowser browser) {
			_browser = browser;
			browser.DocumentComplete += new DWebBrowserEvents2_DocumentCompleteEventHandler(Browser_DocumentComplete);
		}

		public bool ShowBorder {
			get { return !IsFlagSet(DOCHOSTUIFLAG.DOCHOSTUIFLAG_NO3DBORDER); }			
			set {
				if (value == true) {
					ClearFlag(DOCHOSTUIFLAG.DOCHOSTUIFLAG_NO3DBORDER);
				} 
				else {
					SetFlag(DOCHOSTUIFLAG.DOCHOSTUIFLAG_NO3DBORDER);
				}
				RefreshBrowser();
			}
		}

		public bool ShowScrollBars
		{
			get { return !IsFlagSet(DOCHOSTUIFLAG.DOCHOSTUIFLAG_SCROLL_NO); }
			set 
			{
				if (value == true) 
				{
					ClearFlag(DOCHOSTUIFLAG.DOCHOSTUIFLAG_SCROLL_NO);
				} 
				else 
				{
					SetFlag(DOCHOSTUIFLAG.DOCHOSTUIFLAG_SCROLL_NO);
				}
				RefreshBrowser();
			}
		}

		private bool IsFlagSet(DOCHOSTUIFLAG flag) {
			return ((_uiFlags & flag) != 0);
		}

		private void SetFlag(DOCHOSTUIFLAG flag) {
			_uiFlags = _uiFlags | flag;
		}

		private void ClearFlag(DOCHOSTUIFLAG flag) {
			_uiFlags = _uiFlags & ~flag;
		}

		private void RefreshBrowser() {
			if(_bInitialized) {
				object o = 1;
				_browser.Refresh2(ref o);
			}
		}


		#region IDocHostUIHandler Members

		uint IDocHostUIHandler.ShowContextMenu(uint dwID, ref tagPOINT ppt, object pcmdtReserved, object pdispReserved)
		{
			// Throwing a COMException built with S_FALSE gives the COM caller that value as the
			// call's HRESULT instead of a normal return.
			throw new COMException("", S_FALSE);
		}

		void IDocHostUIHandler.GetHostInfo(ref DOCHOSTUIINFO pInfo)
		{
			// This is where ShowBorder and ShowScrollBars reach the browser, which is why each
			// setter follows a change with RefreshBrowser.
			pInfo.dwFlags = (uint)_uiFlags;
		}

		void IDocHostUIHandler.ShowUI(uint dwID, ref object pActiveObject, ref object pCommandTarget, ref object pFrame, ref object pDoc)
		{
		}

		void IDocHostUIHandler.HideUI()
		{
		}

		void IDocHostUIHandler.UpdateUI()
		{
		}

		void IDocHostUIHandler.EnableModeless(int fEnable)
		{
		}

		void IDocHostUIHandler.OnDocWindowActivate(int fActivate)
		{
		}

		void IDocHostUIHandler.OnFrameWindowActivate(int fActivate)
		{
		}

		void IDocHostUIHandler.ResizeBorder(ref tagRECT prcBorder, int pUIWindow, int fRameWindow)
		{
		}

		uint IDocHostUIHandler.TranslateAccelerator(ref tagMSG lpMsg, ref Guid pguidCmdGroup, uint nCmdID)
		{
			throw new COMException("", S_FALSE);
		}

		void IDocHostUIHandler.GetOptionKeyPath(ref string pchKey, uint dw)
		{
		}

		object IDocHostUIHandler.GetDropTarget(ref object pDropTarget)
		{
			return null;
		}

		int IDocHostUIHandler.GetExternal(out object ppDispatch)
		{
			ppDispatch = null;
			return S_OK;
		}

		uint IDocHostUIHandler.TranslateUrl(uint dwTranslate, string pchURLIn, ref string ppchURLOut)
		{
			// Passes the URL back unchanged and returns S_FALSE, not S_OK.
			ppchURLOut = pchURLIn;
			return S_FALSE;
		}

		IDataObject IDocHostUIHandler.FilterDataObject(IDataObject pDO)
		{
			return null;
		}

		#endregion

		private void Browser_DocumentComplete(object sender, AxSHDocVw.DWebBrowserEvents2_DocumentCompleteEvent e)
		{
			IHTMLDocument2 doc = (IHTMLDocument2)_browser.Document;
			// This runs on every completion, so each newly loaded document gets this handler as
			// well.
			if(doc != null) {
				((ICustomDoc)doc).SetUIHandler(this);
			}
			
			// make sure we only force refresh the first time the document is completed, not
			// any following times.  Otherwise we'll cause a never ending loop
			if(!_bInitialized) {
				// The flag is set before the call because RefreshBrowser does nothing while
				// _bInitialized is false.
				_bInitialized = true;
				RefreshBrowser();
			}
		}

	}
}
