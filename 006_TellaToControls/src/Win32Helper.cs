using System;
using System.Runtime.InteropServices;

namespace TellaTo.Controls
{
    class Win32Helper
    {
        private System.Drawing.Graphics graphics;
        IntPtr hdc;

        [DllImport("gdi32")]
        private static extern bool DeleteObject(IntPtr hObject);

        public Win32Helper(System.Drawing.Graphics graphics)
        {
            this.graphics = graphics;
            this.hdc = graphics.GetHdc();
            // The finalizer releases the HDC, then disposes the Graphics: its own finalizer fails
            // while the HDC is taken.
            GC.SuppressFinalize(graphics);
        }

        ~Win32Helper()
        {
            graphics.ReleaseHdc(hdc);
            graphics.Dispose();
        }

        public PanoseFontFamilyTypes GetPanoseFontFamilyType(System.Drawing.Font font)
        {

            // Stays 0 when the font has no outline metrics or the fill call fails, giving the enum
            // value for 0.
            byte result = 0;

            //select font to the hdc 
            IntPtr hFont = font.ToHfont();
            IntPtr prev = Win32.SelectObject(hdc, hFont);

            //call the win32 native api twice
            //first call get the data size
            //second call to get the actual data
            int dataSize = Win32.GetOutlineTextMetrics(hdc, 0, IntPtr.Zero);

            if (dataSize > 0)
            {
                IntPtr buffer = Marshal.AllocCoTaskMem(dataSize);
                // The buffer starts with its own size, set before the call that fills the rest.
                Marshal.WriteInt32(buffer, dataSize);

                int retVal = Win32.GetOutlineTextMetrics(hdc, dataSize, buffer);
                if (retVal != 0)
                {
                    //found the panose number
                    int panoseFontFamilyOffset = 61;
                    result = Marshal.ReadByte(buffer, panoseFontFamilyOffset);
                }

                Marshal.FreeCoTaskMem(buffer);
            }

            // Reselect the previous object so the device context is left as found.
            Win32.SelectObject(hdc, prev);
            DeleteObject(hFont);

            return (PanoseFontFamilyTypes)result;
        }
    }
}
