// Stand-in for TORLATIX.Core.clsWinAPI (user32 calls). Full screen: the window of the handle is
// made to cover the screen it is on.
using System;
using System.Windows.Forms;

namespace TORLATIX.Core
{
    public static class clsWinAPI
    {
        public static void SetWndFullScreen(IntPtr hWnd)
        {
            Control c = Control.FromHandle(hWnd);
            if (c == null) return;
            c.Bounds = Screen.FromControl(c).Bounds;
        }
    }
}
