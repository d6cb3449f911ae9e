// Stand-in for the header-control structures of the absent Bribelio.Win32 library (HDITEM and its
// HDI mask and HDF format flags, as in commctrl.h) and its ISortColumnProvider interface. Written
// from the callers in 028 Bribelio.WinForms.
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Bribelio.Win32
{
    /// <summary>Which HDITEM members are valid.</summary>
    [Flags]
    public enum HDI
    {
        WIDTH = 0x0001,
        HEIGHT = WIDTH,
        TEXT = 0x0002,
        FORMAT = 0x0004,
        LPARAM = 0x0008,
        BITMAP = 0x0010,
        IMAGE = 0x0020,
        ORDER = 0x0080
    }

    /// <summary>Header item format flags.</summary>
    [Flags]
    public enum HDF
    {
        LEFT = 0x0000,
        RIGHT = 0x0001,
        CENTER = 0x0002,
        JUSTIFYMASK = 0x0003,
        RTLREADING = 0x0004,
        SORTDOWN = 0x0200,
        SORTUP = 0x0400,
        IMAGE = 0x0800,
        BITMAP_ON_RIGHT = 0x1000,
        BITMAP = 0x2000,
        STRING = 0x4000,
        OWNERDRAW = 0x8000
    }

    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct HDITEM
    {
        public HDI mask;
        public int cxy;
        public IntPtr pszText;
        public IntPtr hbm;
        public int cchTextMax;
        public HDF fmt;
        public IntPtr lParam;
        public int iImage;
        public int iOrder;
        public uint type;
        public IntPtr pvFilter;
    }

    /// <summary>Something that knows the column a list is sorted by and in which direction.</summary>
    public interface ISortColumnProvider
    {
        int SortColumn { get; }
        SortOrder SortOrder { get; }
    }
}
