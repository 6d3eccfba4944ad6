/*
 * Declares the COM ICustomDoc interface by its fixed IID, so a host can register its own
 * IDocHostUIHandler on an MSHTML document.
 */
namespace Sage.Windows.Forms.Shared
{
	[System.Runtime.InteropServices.ComImport]
	[System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	[System.Runtime.InteropServices.GuidAttribute("3050f3F0-98B5-11CF-BB82-00AA00BDCE0B")]
	internal interface ICustomDoc
	{
		/// <summary>
		/// PreserveSig keeps a failing HRESULT from being thrown as an exception; with a void
		/// return it is simply dropped.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
		void SetUIHandler(IDocHostUIHandler pUIHandler);
	}
}
