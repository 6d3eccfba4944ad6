/*
 * Declares a bool-returning callback delegate that takes a window handle as an int and a
 * rectangle.
 */
using System.Security.Permissions;
using System.Windows.Forms;
using System.Security;
using Syncfusion.Runtime.InteropServices;
using Syncfusion.Licensing;
using Syncfusion.Globalization;
using Syncfusion.Restriction;
using Syncfusion.Documentation;

namespace Syncfusion.Runtime.InteropServices
{
    /// <summary>
    /// Because lParam is ref, the callee works on the caller's rectangle and its changes are
    /// visible to the caller.
    /// </summary>
    [DocumentationExcludeAttribute]
    internal delegate bool CallBack(int hwnd, ref NativeMethods.RECT lParam);
}
