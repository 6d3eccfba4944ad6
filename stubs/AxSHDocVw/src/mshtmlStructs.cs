// Stand-in for the mshtml structures a browser host handler receives (Microsoft.mshtml): a point,
// a rectangle and a window message, laid out as in the Windows SDK.
namespace mshtml
{
    public struct tagPOINT
    {
        public int x;
        public int y;
    }

    public struct tagRECT
    {
        public int left;
        public int top;
        public int right;
        public int bottom;
    }

    public struct tagMSG
    {
        public System.IntPtr hwnd;
        public uint message;
        public System.IntPtr wParam;
        public System.IntPtr lParam;
        public uint time;
        public tagPOINT pt;
    }
}
