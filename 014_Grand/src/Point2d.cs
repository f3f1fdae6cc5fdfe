/*
 * A 2D point value with operators against vectors, points and scalars, tolerance-based equality,
 * lexicographic ordering, and conversions to 3D and to and from PointF. Text becomes a point in
 * three ways. The string constructor splits on commas, the implicit string conversion uses a
 * lazily built regex with invariant-culture parsing, and Point2dConverter does it through the
 * TypeConverter attribute. Equality uses the shared static TOL, and the hash code is constant so
 * hashing stays consistent with it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Drawing;
using System.ComponentModel;
namespace Grand
{
    [TypeConverter(typeof(Point2dConverter))]
    public struct Point2d
    {
        public double X;
        public double Y;

        /// <summary>
        /// Built on first use by GetExpRegex, then reused.
        /// </summary>
        private static Regex ExpRegex = null;

        /// <summary>
        /// Absolute per-axis tolerance for == and !=; public and static, so a change alters every
        /// comparison.
        /// </summary>
        public static double TOL = 1e-5;
        public static Point2d ZERO = new Point2d(0, 0);
        public static Point2d XAxis = new Point2d(1, 0);
        public static Point2d YAxis = new Point2d(0, 1);
        public Point2d(double A_1, double A_2)
        {
            this.X = A_1;
            this.Y = A_2;
        }
        public Point2d(string txt)
        {
            // Text with no comma throws IndexOutOfRangeException at v[1], and null text throws
            // NullReferenceException.
            var v = txt.Split(',');
            X = Text.Val(v[0]);
            Y = Text.Val(v[1]);
        }
        public Vector2d ToVector()
        {
            return new Vector2d(X, Y);
        }
        /// <summary>
        /// Only the vector's X and Y are used; Z is dropped.
        /// </summary>
        public static Point2d operator +(Point2d p, Vector3d v)
        {
            return new Point2d(p.X + v.X, p.Y + v.Y);
        }

        public static Point2d operator +(Point2d p, Vector2d v)
        {
            return new Point2d(p.X + v.X, p.Y + v.Y);
        }
        public static Vector2d operator -(Point2d p1, Point2d p2)
        {
            return new Vector2d(p1.X - p2.X, p1.Y - p2.Y);
        }

        public static Point2d operator +(Point2d p1, Point2d p2)
        {
            return new Point2d(p1.X + p2.X, p1.Y + p2.Y);
        }
        public static Point2d operator -(Point2d p, Vector3d v)
        {
            return new Point2d(p.X - v.X, p.Y - v.Y);
        }
        public static Point2d operator -(Point2d p, Vector2d v)
        {
            return new Point2d(p.X - v.X, p.Y - v.Y);
        }

        /// <summary>
        /// Component-wise product, e.g. (2,3) * (4,5) = (8,15).
        /// </summary>
        public static Point2d operator *(Point2d p, Vector2d v)
        {
            return new Point2d(p.X * v.X, p.Y * v.Y);
        }

        public static Point2d operator *(Point2d p, double z)
        {
            return new Point2d(p.X * z, p.Y * z);
        }

        public static Point2d operator /(Point2d p, Vector2d v)
        {
            // Each component whose divisor is within 1e-16 of zero becomes 0 rather than infinity
            // or NaN, e.g. (4,6) / (2,0) gives (2,0).
            double y = 0;
            if (Math.Abs(v.Y) > 1e-16)
            {
                y = p.Y / v.Y;
            }
            double x = 0;
            if (Math.Abs(v.X) > 1e-16)
            {
                x = p.X / v.X;
            }
            Point2d s = new Point2d(x, y);
            return s;
        }
        public static Point2d operator /(Point2d p, double z)
        {
            // A divisor within 1e-16 of zero yields (0,0).
            double y = 0;
            if (Math.Abs(z) > 1e-16)
            {
                y = p.Y / z;
            }
            double x = 0;
            if (Math.Abs(z) > 1e-16)
            {
                x = p.X / z;
            }
            Point2d s = new Point2d(x, y);
            return s;
        }
        public static bool operator ==(Point2d p1, Point2d p2)
        {
            // A square box test that is not transitive: (0,0) == (0.6e-5,0) and (0.6e-5,0) ==
            // (1.2e-5,0), yet (0,0) != (1.2e-5,0).
            return Math.Abs(p1.X - p2.X) < TOL && Math.Abs(p1.Y - p2.Y) < TOL ? true : false;

        }
        public static bool operator !=(Point2d p1, Point2d p2)
        {
            return !(p1 == p2);
        }
        public override bool Equals(object obj)
        {
            if (obj is Point2d)
            {
                return (Point2d)obj == this;
            }
            return false;
        }
        public override int GetHashCode()
        {
            // Constant so that points equal under the TOL test always share a hash; hash-based
            // sets and dictionaries then compare every entry with Equals.
            return 0;
        }

        public static bool operator <(Point2d p1, Point2d p2)
        {
            // Orders by X, then by Y only when X is exactly equal. These comparisons ignore TOL,
            // so two points can be == and still be < each other.
            if (p1.X == p2.X) return p1.Y < p2.Y;
            return p1.X < p2.X;
        }
        public static bool operator >(Point2d p1, Point2d p2)
        {
            if (p1.X == p2.X) return p1.Y > p2.Y;
            return p1.X > p2.X;
        }

        public double Distance(Point2d pt)
        {
            Vector2d v = pt - this;
            return v.Length();
        }
        public Point3d To3d()
        {
            return new Point3d(X, Y, 0);
        }
        /// <summary>
        /// 点的相似性对比
        /// </summary>
        /// <param name="pt"></param>
        /// <param name="dist"></param>
        /// <returns></returns>
        public bool Equals(Point2d pt, double dist)
        {
            // The per-axis checks reject far points before the squared length is computed, and the
            // final test is inclusive. E.g. an offset of (3,4) passes with dist 5, fails the
            // length test with dist 4.9, and fails the Y check with dist 3.5.
            Vector2d o = this - pt;
            if (Math.Abs(o.X) > dist)
            {
                return false;
            }
            if (Math.Abs(o.Y) > dist)
            {
                return false;
            }
            return o.LengthSqrd() <= dist * dist;
        }
        /// <summary>
        /// 判断三点是否共斜率的问题
        /// 计算 p1 点到p2点的向量,再计算该向量的法线,计算此法线反方向,然后计算此法线的长度
        /// 如果该长度小等dist时,则p3点和p1点与p2点共斜率
        /// 
        /// </summary>
        /// <param name="pt1">起点1</param>
        /// <param name="pt2">起点2</param>
        /// <param name="pt3">终点</param>
        /// <param name="dist">比较的长度,小等于此长度前点和线共斜率</param>
        /// <returns></returns>
        public static bool SlopesEquals(Point2d pt1, Point2d pt2, Point2d pt3, double dist = 0)
        {

            // v is perpendicular to pt1->pt2, so l measures pt3's offset across the line through
            // pt1 and pt2; the default dist of 0 demands an exact zero.
            Vector2d v = (pt2 - pt1).Normal().Rotate90();
            double l = v * (pt3 - pt1);
            return Math.Abs(l) <= dist;
        }
        public Point2d Transform(Matrax3d m)
        {
            // Lifting to Z = 0 means the matrix's third column has no effect, and unlike Matrax3d
            // * Point2d, V3 and V7 are not added.
            Point3d pt = new Point3d(X, Y, 0);
            pt = m * pt;
            Point2d pt2 = new Point2d(pt.X, pt.Y);
            return pt2;

        }
        public Point2d Mid(Point2d pt)
        {
            // The halfway point: this plus half the offset to pt.
            Vector2d v = (pt - this) / 2;
            Point2d p = new Point2d(X + v.X, Y + v.Y);
            return p;
        }

        public override string ToString()
        {
            // Writes X and Y joined by a comma, the form the string constructor splits.
            return X + "," + Y;
        }
        public double this[int index]
        {
            get
            {
                // Index 0 is X and 1 is Y; any other index throws. The setter changes only the
                // variable it is called on, since Point2d is a struct.
                switch (index)
                {
                    case 0:
                        {
                            return X;
                        }
                    case 1:
                        {
                            return Y;
                        }
                    default:
                        throw new IndexOutOfRangeException();
                }
            }
            set
            {
                switch (index)
                {
                    case 0:
                        {
                            X = value;
                            break;
                        }
                    case 1:
                        {
                            Y = value;
                            break;
                        }
                    default:
                        throw new IndexOutOfRangeException();
                }
            }
        }


        #region class tools

        internal static Regex GetExpRegex()
        {
            if (ExpRegex == null)
            {
                // Matches decimals with an optional minus sign and '.' fraction. The first match
                // anywhere in the text is used.
                ExpRegex = new Regex("(?<X>-?\\d+(\\.\\d+)?)\\s*[,]\\s*(?<Y>-?\\d+(\\.\\d+)?)");
            }
            return ExpRegex;
        }
        #endregion
        #region operator
        public static implicit operator Point2d(string txt)
        {
            // Text without a match gives default (0,0), not an exception, and null text makes
            // IsMatch throw ArgumentNullException. Values parse with the invariant culture, so '.'
            // is the decimal mark.
            Regex r = GetExpRegex();
            if (r.IsMatch(txt))
            {
                var m = r.Match(txt);
                double x = double.Parse(m.Groups["X"].Value, System.Globalization.CultureInfo.InvariantCulture);
                double y = double.Parse(m.Groups["Y"].Value, System.Globalization.CultureInfo.InvariantCulture);
                return new Point2d(x, y);
            }
            return default(Point2d);
        }
        public static explicit operator PointF(Point2d p)
        {
            // Narrows to float, so digits beyond float precision are lost.
            return new PointF((float)p.X, (float)p.Y);
        }
        public static explicit operator Point2d(PointF p)
        {
            return new Point2d(p.X, p.Y);
        }
        public static explicit operator Pointf(Point2d p)
        {
            return new Pointf((float)p.X, (float)p.Y);
        }
        public static explicit operator Point2d(Pointf p)
        {
            return new Point2d(p.X, p.Y);
        }

        #endregion
        /// <summary>
        /// 2D平面绕点旋转
        /// </summary>
        /// <param name="pt">中心点</param>
        /// <param name="angle">弧度</param>
        /// <returns></returns>
        public Point2d Rotate(Point2d pt, double angle)
        {

            // Works on the offset from pt: that offset is rotated by angle radians and added back
            // to pt.
            Vector2d v = this - pt;
            v = v.Rotate(angle);
            return pt + v;
        }
        /// <summary>
        /// 2D平面绕点旋转
        /// </summary>
        /// <param name="pt">中心点</param>
        /// <param name="co">COS</param>
        /// <param name="si">SIN</param>
        /// <returns></returns>
        public Point2d Rotate(Point2d pt, double co, double si)
        {

            // Taking a precomputed cosine and sine lets a caller turning many points by one angle
            // call Math.Cos and Math.Sin once.
            Vector2d v = this - pt;
            v = v.Rotate(co, si);
            return pt + v;
        }

    }

    public class Point2dConverter : TypeConverter
    {
        public Point2dConverter() { }
        public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            // A string gives a point from the first two numbers Text.ToArray finds; fewer numbers,
            // or a value that is not a string, gives (0,0).
            if (value is string)
            {
                List<double> xy = Text.ToArray<double>((string)value);
                if (xy.Count > 1)
                {
                    return new Point2d(xy[0], xy[1]);
                }
            }
            return new Point2d(0, 0);

        }
    }
}
