/*
 * Imports the browser's host UI interface by its GUID. COM calls its methods by slot, so the
 * members must stay in this order. PreserveSig methods return their HRESULT as is; for the others,
 * a failing HRESULT surfaces as an exception.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using mshtml;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// The browser's host UI handler (COM IDocHostUIHandler): a document that has it set asks it
	/// for its host flags, context menu, accelerators, URL translation and drop target.
	/// </summary>
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	[Guid("bd3f23c0-d43e-11cf-893b-00aa00bdce1a")]
	internal interface IDocHostUIHandler
	{
		/// <summary>
		/// Returning S_OK (0) tells the browser the host handled the menu; S_FALSE (1) lets the
		/// browser show its own.
		/// </summary>
		[PreserveSig] uint ShowContextMenu(uint dwID, ref tagPOINT ppt, [MarshalAs(UnmanagedType.IUnknown)] object pcmdtReserved, [MarshalAs(UnmanagedType.IDispatch)] object pdispReserved);
		void GetHostInfo(ref DOCHOSTUIINFO pInfo);
		void ShowUI(uint dwID, ref object pActiveObject, ref object pCommandTarget, ref object pFrame, ref object pDoc);
		void HideUI();
		void UpdateUI();
		void EnableModeless(int fEnable);
		void OnDocWindowActivate(int fActivate);
		void OnFrameWindowActivate(int fActivate);
		void ResizeBorder(ref tagRECT prcBorder, int pUIWindow, int fRameWindow);
		/// <summary>
		/// S_OK means the host took the key; S_FALSE lets the browser process it.
		/// </summary>
		[PreserveSig] uint TranslateAccelerator(ref tagMSG lpMsg, ref Guid pguidCmdGroup, uint nCmdID);
		void GetOptionKeyPath([MarshalAs(UnmanagedType.BStr)] ref string pchKey, uint dw);
		object GetDropTarget(ref object pDropTarget);
		/// <summary>
		/// The object returned becomes the page script's window.external.
		/// </summary>
		[PreserveSig] int GetExternal([MarshalAs(UnmanagedType.IDispatch)] out object ppDispatch);
		[PreserveSig] uint TranslateUrl(uint dwTranslate, [MarshalAs(UnmanagedType.BStr)] string pchURLIn, [MarshalAs(UnmanagedType.BStr)] ref string ppchURLOut);
		IDataObject FilterDataObject(IDataObject pDO);
	}
}
