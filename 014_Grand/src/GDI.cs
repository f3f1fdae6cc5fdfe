/*
 * Measures text with GDI+ on a Graphics built from the screen's device context, so no form or
 * control has to exist.
 */
namespace Grand
{
    using System;
    using System.Drawing;

    public static class GDI
    {
        /// <summary>
        /// A width of zero or less passes an area of 0 by 0. A positive width passes that width
        /// with float.MaxValue as height. Example: width 200 gives 200 by float.MaxValue.
        /// </summary>
        public static SizeF MeasureString(string text, Font font, int width = 0, StringFormat stringFormat = null)
        {
            return MeasureString(text, font, new SizeF(width, width <= 0 ? 0 : float.MaxValue), stringFormat);
        }

        public static SizeF MeasureString(string text, Font font, SizeF area, StringFormat stringFormat = null)
        {
            IntPtr hDC = IntPtr.Zero;
            Graphics g = null;
            try
            {
                hDC = API.GetDC(IntPtr.Zero);
                g = Graphics.FromHdc(hDC);
                g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality;
                return g.MeasureString(text, font, area, stringFormat);
            }
            finally
            {
                // The Graphics is disposed before the DC it was built on is released. The checks
                // skip cleanup of anything that was never acquired.
                if (g != null)
                    g.Dispose();
                if (hDC != IntPtr.Zero)
                    API.ReleaseDC(IntPtr.Zero, hDC);
            }
        }
    }
}
