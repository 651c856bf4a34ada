using System;
using System.Runtime.InteropServices;

namespace TellaTo.Controls
{
    internal static class Win32
    {
        [DllImport("gdi32")]
        public static extern IntPtr SelectObject(IntPtr hdc, IntPtr hgdiobj);

        /// <summary>
        /// The ANSI form: Win32Helper reads the PANOSE family byte at its offset in OUTLINETEXTMETRICA.
        /// </summary>
        [DllImport("gdi32", CharSet = CharSet.Ansi)]
        public static extern int GetOutlineTextMetrics(IntPtr hdc, int cbData, IntPtr lpOTM);
    }
}
