/*
 * Generic 2D point whose arithmetic runs in double. Coordinates are read as doubles through Dx and
 * Dy, combined, and converted back to T by Initial. Vector2 supplies the offsets for + and -, and
 * subtracting one point from another yields a Vector2. Equals(pt, dev) adds a distance-tolerance
 * comparison.
 */
using System;
using System.Runtime.CompilerServices;

namespace Earth.Arith
{
    public struct Point2<T>
    {
        public T X;
        public T Y;

        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 public Point2(T x, T y)
        {
            X = x;
            Y = y;
        }

        /// <summary>
        /// Convert.ChangeType rounds half to even for integral T, so 2.5 becomes 2 and 3.5 becomes
        /// 4. A value outside T's range throws OverflowException.
        /// </summary>
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 static internal Point2<T> Initial(double x, double y)
        {
            T vX = (T)Convert.ChangeType(x, typeof(T));
            T vY = (T)Convert.ChangeType(y, typeof(T));
            return new Point2<T>(vX, vY);
        }

        internal double Dx
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get { return (double)Convert.ChangeType(X, typeof(double)); }
        }
        internal double Dy
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get { return ((double)Convert.ChangeType(Y, typeof(double))); }
        }

                    [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public static Point2<T> operator *(Point2<T> v, T s)
        {
            double ss = (double)Convert.ChangeType(s, typeof(double));
            double x = v.Dx * ss;
            double y = v.Dy * ss;
            return Initial(x, y);
        }

                    /// <summary>
                    /// Divides in double. When s is zero the result is an infinity or NaN, and
                    /// Initial then throws OverflowException for integral T.
                    /// </summary>
                    [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public static Point2<T> operator /(Point2<T> v, T s)
        {
            double ss = (double)Convert.ChangeType(s, typeof(double));
            double x = v.Dx / ss;
            double y = v.Dy / ss;
            return Initial(x, y);
        }

                    [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public static Point2<T> operator +(Point2<T> p, Vector2<T> v)
        {
            return Initial(p.Dx + v.DoubleX, p.Dy + v.DoubleY);
        }

                    [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public static Point2<T> operator -(Point2<T> p, Vector2<T> v)
        {
            return Initial(p.Dx - v.DoubleX, p.Dy - v.DoubleY);
        }

                    [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public static Vector2<T> operator -(Point2<T> a, Point2<T> b)
        {
            return Vector2<T>.Initial(a.Dx - b.Dx, a.Dy - b.Dy);
        }


        /// <summary>
        /// XOR of the two hashes. As a result, (a, b) and (b, a) hash alike, and any point with X
        /// equal to Y hashes to 0.
        /// </summary>
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 public override int GetHashCode()
        {
            return (X.GetHashCode() ^ Y.GetHashCode());
        }

        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 public override string ToString()
        {
            return string.Format("Edge<{0}, {1}>", X, Y);
        }

        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 public static explicit operator Point2<double>(Point2<T> p)
        {
            return new Point2<double>(p.Dx, p.Dy);
        }

        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 public static explicit operator Point2<Single>(Point2<T> p)
        {
            return new Point2<Single>((Single)Convert.ChangeType(p.X, typeof(Single)), (Single)Convert.ChangeType(p.Y, typeof(Single)));
        }

                            /// <summary>
                            /// This overload takes a tolerance and does not override object.Equals,
                            /// so default value equality is unchanged.
                            /// </summary>
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public bool Equals(Point2<T> pt, double dev)
        {
            // Same tolerance test as Polygon2.Compare, with the difference taken in double
            // coordinates.
            double Dox = Dx - pt.Dx;
            double Doy = Dy - pt.Dy;
            if (Math.Abs(Dox) <= dev && Math.Abs(Dox) <= dev)
            {
                // True when the points are within Euclidean distance dev, inclusive. With dev 5,
                // differences of (3, 4) give 9 + 16 = 25, which passes.
                return (Dox * Dox + Doy * Doy <= dev * dev);
            }
            return (false);
        }
    }
}
