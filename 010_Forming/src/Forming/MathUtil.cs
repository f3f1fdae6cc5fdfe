/*
 * Provides static helpers for the drawing code: float angle constants and conversions, angle
 * normalization, a generic swap, Win32 input method imports and a small text image builder. The
 * helpers are independent and keep no state.
 */
using System;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Forming
{
    public static class MathUtil
    {
        /// <summary>
        /// P/Invoke declarations for the Windows Input Method Manager: the first reads a window's
        /// input context and the second replaces it.
        /// </summary>
        [DllImport("Imm32.dll")]
        internal static extern IntPtr ImmGetContext(IntPtr hWnd);

        [DllImport("Imm32.dll")]
        internal static extern IntPtr ImmAssociateContext(IntPtr hWnd, IntPtr hIMC);



        public static readonly float PI2 = 6.2831855f;//2*PI

        /// <summary>
        /// 90度, PI/2
        /// </summary>
        public static readonly float PI90 = 1.5707964f;

        public static readonly float PI270 = 4.712389f;

        public static readonly float ZERO = 1e-14f;



        [MethodImpl(MethodImplOptions.NoInlining)]
        public static float TODU(this float angle)
        {
            // 57.29578 here and 0.017453292 in ToRadians are reciprocal factors whose product is
            // about 1, so converting one way and back returns roughly the input.
            return angle * 57.29578f;
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        public static float ToRadians(float angle)
        {
            return angle * 0.017453292f;
        }


        /// <summary>
        /// Adds or subtracts PI2 until the value lies in 0..PI2. A value of exactly PI2 is kept,
        /// and NaN fails both tests and is returned unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static double NormalizeAngle(double angle)
        {
            while (angle < 0) angle += PI2;
            while (angle > PI2) angle -= PI2;
            return angle;
        }

        /// <summary>
        /// Normalize angles between 0 and 2*PI.
        /// </summary>
        /// <returns>angle normalized between 0 and 2*PI</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static double NormalizeAngleTwoPi(double angle)
        {
            if (double.IsNaN(angle))
				return 0;			

			double alpha = angle;

			if (alpha < 0) 
			{
                // Subtracting PI2 times the floor folds the value in one step: -1 gives -1 + PI2 ≈
                // 5.283, and 7 gives 7 - PI2 ≈ 0.717. A value of exactly PI2 is left as is.
                alpha -= PI2 * Math.Floor(alpha / PI2);
			} 
			else if (alpha > PI2) 
			{
                alpha -= PI2 * Math.Floor(alpha / PI2);
			}

			return alpha;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Swap<T>(ref T a, ref T b)
        {
            T t = a;
            a = b;
            b = t;
        }



        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static Bitmap CreateTextBitmap(string text)
        {
            Font font = new Font("宋体", 10f);
            SizeF size = TextRenderer.MeasureText(text, font);
            // Four extra pixels of height leave room for the text, which is drawn at offset (2, 3)
            // on the filled background. The caller owns the returned bitmap and must dispose it.
            Bitmap bitmap = new Bitmap((int)size.Width, (int)size.Height + 4);
            Graphics g = Graphics.FromImage(bitmap);
            SolidBrush brush = new SolidBrush(Color.FromArgb(199, 199, 220));
            g.FillRectangle(brush, 0, 0, bitmap.Width, bitmap.Height);
            g.DrawString(text, font, new SolidBrush(Color.Blue), 2, 3);
            g.Dispose();
            font.Dispose();
            brush.Dispose();

            return bitmap == null ? null : bitmap;
        }
    }
}
