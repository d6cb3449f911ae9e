// Stand-in for NativeMethods of the absent Bribelio.Win32 library (user32, uxtheme and gdi32
// wrappers). Written from its callers (028 Bribelio.WinForms, 018 client). Under Mono there is no
// user32: calls that have a meaning on this process's own windows (bring a window forward, its
// minimized state, show/restore) are done in managed code through Control.FromHandle; the rest
// (themes, header-control and list-view messages, metafile bits) return a harmless result.
using System;
using System.Windows.Forms;

namespace Bribelio.Win32
{
    public static class NativeMethods
    {
        // ShowWindow commands the callers pass
        private const int SW_HIDE = 0;
        private const int SW_SHOWNORMAL = 1;
        private const int SW_SHOWMINIMIZED = 2;
        private const int SW_SHOWMAXIMIZED = 3;
        private const int SW_RESTORE = 9;

        /// <summary>Activates the window when it is a form of this process; false otherwise.</summary>
        public static bool SetForegroundWindow(IntPtr hWnd)
        {
            Form form = FormFromHandle(hWnd);
            if (form == null) return false;

            form.Activate();
            return true;
        }

        /// <summary>True when the window is a minimized form of this process.</summary>
        public static bool IsIconic(IntPtr hWnd)
        {
            Form form = FormFromHandle(hWnd);
            return form != null && form.WindowState == FormWindowState.Minimized;
        }

        /// <summary>Shows, hides, minimizes, maximizes or restores a form of this process; returns
        /// whether it was visible before, as user32 does.</summary>
        public static bool ShowWindow(IntPtr hWnd, int nCmdShow)
        {
            Form form = FormFromHandle(hWnd);
            if (form == null) return false;

            bool wasVisible = form.Visible;
            switch (nCmdShow)
            {
                case SW_HIDE:
                    form.Hide();
                    break;
                case SW_SHOWMINIMIZED:
                    form.Show();
                    form.WindowState = FormWindowState.Minimized;
                    break;
                case SW_SHOWMAXIMIZED:
                    form.Show();
                    form.WindowState = FormWindowState.Maximized;
                    break;
                case SW_SHOWNORMAL:
                case SW_RESTORE:
                    form.Show();
                    form.WindowState = FormWindowState.Normal;
                    break;
                default:
                    form.Show();
                    break;
            }
            return wasVisible;
        }

        /// <summary>Visual-style themes do not exist here: nothing to apply, S_OK.</summary>
        public static int SetWindowTheme(IntPtr hWnd, string pszSubAppName, string pszSubIdList)
        {
            return 0;
        }

        /// <summary>Child windows by dialog id are not reachable here (the list view's header has
        /// no handle of its own): returns a zero handle, which callers treat as "no such item".</summary>
        public static IntPtr GetDlgItem(IntPtr hDlg, int nIDDlgItem)
        {
            return IntPtr.Zero;
        }

        /// <summary>Header-control messages have no receiver here: the item is left unchanged.</summary>
        public static int SendMessage(IntPtr hWnd, int msg, IntPtr wParam, ref HDITEM lParam)
        {
            return 0;
        }

        /// <summary>List-view messages (selected column shading) have no receiver here.</summary>
        public static int SendMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam)
        {
            return 0;
        }

        /// <summary>Enhanced metafile handles cannot be read back here: zero bytes.</summary>
        public static int GetEnhMetaFileBits(int hemf, int cbBuffer, byte[] lpbBuffer)
        {
            return 0;
        }

        private static Form FormFromHandle(IntPtr hWnd)
        {
            if (hWnd == IntPtr.Zero) return null;
            return Control.FromHandle(hWnd) as Form;
        }
    }
}
