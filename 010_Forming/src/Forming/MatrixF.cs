/*
 * Holds a 2D affine transform as six floats laid out like System.Drawing.Drawing2D.Matrix. It has
 * factory methods for translation, scaling and rotation, composition by *, and application to
 * points and vectors. Conversions to and from the GDI+ Matrix copy the six elements in the same
 * order. Products and point transforms are computed in double and rounded back to float.
 */
using System;
using System.Drawing;
using System.Runtime.CompilerServices;

namespace Forming
{
    /// <summary>
    /// 变换矩阵
    /// </summary>
    public struct MatrixF
    {
        /// <summary>
        /// M11..M22 form the linear part, and M31, M32 the offset added after it.
        /// </summary>
        public float M11;

        public float M12;

        public float M21;

        public float M22;

        public float M31;

        public float M32;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public MatrixF(float m11, float m12, float m21, float m22, float m31, float m32)
        {
            M11 = m11;
            M12 = m12;
            M21 = m21;
            M22 = m22;
            M31 = m31;
            M32 = m32;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static implicit operator System.Drawing.Drawing2D.Matrix(MatrixF m)
        {
            // Each conversion creates a new GDI+ Matrix, which the receiver must dispose.
            return new System.Drawing.Drawing2D.Matrix(m.M11, m.M12, m.M21, m.M22, m.M31, m.M32);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static implicit operator MatrixF(System.Drawing.Drawing2D.Matrix m)
        {
            float[] e = m.Elements;
            return new MatrixF(e[0], e[1], e[2], e[3], e[4], e[5]);
        }

        /// <summary>
        /// pt平移变换矩阵
        /// </summary> 
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static MatrixF Translation(float x, float y)
        {
            return new MatrixF(1, 0, 0, 1, x, y);
        }

        /// <summary>
        /// 单位矩阵
        /// </summary>
        public static MatrixF Identity
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return new MatrixF(1, 0, 0, 1, 0, 0);
            }
        }

        /// <summary>
        /// 以center为中心点，放大X倍Y倍的变换矩阵
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static MatrixF Scale(float x, float y, PointF center)
        {
            // The offset keeps center fixed: scaling by 2 about (1, 1) maps (1, 1) to itself and
            // (2, 1) to (3, 1).
            return new MatrixF(x, 0, 0, y, center.X - x * center.X, center.Y - y * center.Y);
        }

        /// <summary>
        /// 放大X倍Y倍的变换矩阵
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static MatrixF Scale(float x, float y)
        {
            return new MatrixF(x, 0, 0, y, 0, 0);
        }

        /// <summary>
        /// 旋转变换矩阵
        /// </summary>
        /// <param name="angle">旋转角度</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static MatrixF Rotation(float angle)
        {
            float x = (float)Math.Cos(angle);
            float y = (float)Math.Sin(angle);
            // Applied with the point operator, (1, 0) becomes (cos angle, -sin angle), so angle
            // π/2 sends it to (0, -1); callers pass -angle to turn by +angle.
            return new MatrixF(x, y, -y, x, 0, 0);
        }


        public bool IsIdentity
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Exact comparison, so any rounding residue makes this false.
                return M11 == 1 && M12 == 0 && M21 == 0 && M22 == 1 && M31 == 0 && M32 == 0;
            }
        }


        /// <summary>
        /// 矩阵相乘
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static MatrixF operator *(MatrixF a, MatrixF b)
        {
            // The linear part is the ordinary 2×2 product, and the offset is a's offset passed
            // through b's linear part plus b's offset. When a's offset is zero, as in Rotation *
            // Scale * Translation, the result's offset is simply the last factor's.
            return new MatrixF(
                (float)((double)a.M11 * b.M11 + (double)a.M12 * b.M21),
                (float)((double)a.M11 * b.M12 + (double)a.M12 * b.M22),
                (float)((double)a.M21 * b.M11 + (double)a.M22 * b.M21),
                (float)((double)a.M21 * b.M12 + (double)a.M22 * b.M22),
                (float)((double)a.M31 * b.M11 + (double)a.M32 * b.M21 + b.M31),
                (float)((double)a.M31 * b.M12 + (double)a.M32 * b.M22 + b.M32)
                );
        }

        /// <summary>
        /// pt乘以矩阵
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Pointf operator *(MatrixF m, Pointf pt)
        {
            // Each output coordinate combines one row of the linear part with the point and then
            // adds the offset.
            return new Pointf(
                (float)((double)m.M11 * pt.X + (double)m.M12 * pt.Y + m.M31),
                (float)((double)m.M21 * pt.X + (double)m.M22 * pt.Y + m.M32)
                );
        }


        /// <summary>
        /// Vector乘以矩阵
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Vectorf operator *(MatrixF m, Vectorf pt)
        {
            // Vectors take only the linear part, so translation does not move them.
            return new Vectorf(
                (float)((double)m.M11 * pt.X + (double)m.M12 * pt.Y),
                (float)((double)m.M21 * pt.X + (double)m.M22 * pt.Y)
                );
        }
    }
}
