/*
 * Single-precision 2D geometry values (box, circle, affine matrix, bulged vertex, segment) plus
 * string converters for property editing. Boundf grows by Add and Update, often starting from
 * Infinity. Its Intersect family reports 0 for apart, 1 for the argument lying inside this box,
 * and 2 for overlap. The segment and disc tests first run the box-to-box test and refine only when
 * it gives 2, using Segment.Position for the side of a line. Circlef.Tangent reduces to
 * Circlef.Intersections, and VertexF.CreatePath turns bulged vertex lists into GDI+ paths through
 * Arcf.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
namespace Grand
{
    /// <summary>
    /// 矩形
    /// </summary>
    public struct Boundf
    {
        #region 属性
        /// <summary>
        /// 重心
        /// </summary>
        public Pointf CorePoint
        {
            // Midpoint of the two corners, e.g. X1=0, X2=4, Y1=2, Y2=6 gives (2,4).
            get { return new Pointf(X1 + Width * 0.5f, Y1 + Height * 0.5f); }
        }
        public bool IsEmpty
        {
            // Empty only when a minimum exceeds its maximum, as in a fresh Infinity() box. A
            // single-point box with X1==X2 is not empty.
            get { return X1 > X2 || Y1 > Y2; }
        }
        #endregion

        /// <summary>
        /// 创建反向无限的边框，用于累加
        /// </summary>
        /// <returns></returns>
        public static Boundf Infinity()
        {
            // Minimums start at MaxValue and maximums at MinValue, so the first Add or Update
            // overwrites all four fields; Add((3,5)) yields X1=X2=3, Y1=Y2=5.
            var b = new Boundf();
            b.Y1 = b.X1 = float.MaxValue;
            b.Y2 = b.X2 = float.MinValue;
            return b;
        }

        public Boundf(Pointf pt)
        {
            X1 = X2 = pt.X;
            Y1 = Y2 = pt.Y;
        }
        /// <summary>
        /// All fields are assigned before Add is called, so the struct is fully set. Add then
        /// orders the corners whatever their order, e.g. (5,1) and (2,4) give X1=2, Y1=1, X2=5,
        /// Y2=4.
        /// </summary>
        public Boundf(Pointf spt, Pointf ept)
        {
            X1 = X2 = spt.X;
            Y1 = Y2 = spt.Y;
            Add(ept);
        }
        /// <summary>
        /// Stores the values as given without ordering them; passing x1&gt;x2 or y1&gt;y2 produces
        /// a box whose IsEmpty is true.
        /// </summary>
        internal Boundf(float x1,float y1,float x2 ,float y2)
        {
            this.X1 = x1;
            this.Y1 = y1;
            this.X2 = x2;
            this.Y2 = y2;
        }
        /// <summary>
        /// Needs at least one point, since pts[0] seeds the box before the rest are added.
        /// </summary>
        public Boundf(IList<Pointf> pts)
        {
            X1 = X2 = pts[0].X;
            Y1 = Y2 = pts[0].Y;
            for (int i = 1; i < pts.Count; i++)
            {
                Add(pts[i]);
            }
        }
        /// <summary>
        /// Square of side 2r around pt, the box of a disc; a negative r gives an empty box.
        /// </summary>
        public Boundf(Pointf pt, float r)
        {
            X1 = pt.X - r;
            Y1 = pt.Y - r;
            X2 = pt.X + r;
            Y2 = pt.Y + r;
        }
        /// <summary>
        /// 扩展边框
        /// </summary>
        /// <param name="xlen"></param>
        /// <param name="ylen"></param>
        /// <returns></returns>
        public Boundf Expand(float xlen, float ylen)
        {
            // Returns a new box and leaves this one unchanged; negative lengths shrink it and can
            // make it empty.
            var b = new Boundf();
            b.X1 = X1 - xlen;
            b.Y1 = Y1 - ylen;
            b.X2 = X2 + xlen;
            b.Y2 = Y2 + ylen;
            return b;
        }
        public bool Contains(Pointf pt)
        {
            // Edges are inclusive, so a point on the border counts as inside.
            return pt.X >= X1 && pt.X <= X2 && pt.Y >= Y1 && pt.Y <= Y2;
        }
        public void Add(Pointf pt)
        {
            // Only widens the box; each coordinate is compared on its own.
            if (X1 > pt.X) X1 = pt.X;
            if (Y1 > pt.Y) Y1 = pt.Y;
            if (X2 < pt.X) X2 = pt.X;
            if (Y2 < pt.Y) Y2 = pt.Y;
        }
        /// <summary>
        /// Unions box into this one in place; an Infinity() argument changes nothing because its
        /// minimums are MaxValue and its maximums MinValue.
        /// </summary>
        public void Update(Boundf box)
        {
            if (X1 > box.X1)
                X1 = box.X1;
            if (X2 < box.X2)
                X2 = box.X2;
            if (Y1 > box.Y1)
                Y1 = box.Y1;
            if (Y2 < box.Y2)
                Y2 = box.Y2;
        }

        /// <summary>
        /// Shifts both corners by v, so Width and Height stay the same.
        /// </summary>
        public static Boundf operator +(Boundf b, Vectorf v)
        {
            return new Boundf(b.X1 + v.X, b.Y1 + v.Y, b.X2 + v.X, b.Y2 + v.Y);
        }
        public static Boundf operator -(Boundf b, Vectorf v)
        {
            return new Boundf(b.X1 - v.X, b.Y1 - v.Y, b.X2 - v.X, b.Y2 - v.Y);
        }
        public static explicit operator RectangleF(Boundf b)
        {
            // Builds the rectangle from the (X1,Y1) corner and the size, so RectangleF.Right and
            // Bottom equal X2 and Y2.
            return new RectangleF(new PointF(b.X1, b.Y1), new SizeF(b.Width, b.Height));
        }
        public static explicit operator Boundf(RectangleF b)
        {
            // RectangleF.Right and Bottom (X+Width, Y+Height) become X2 and Y2, so a round trip
            // through both casts keeps the same four numbers.
            Boundf l = new Boundf();
            l.X1 = b.X;
            l.Y1 = b.Y;
            l.X2 = b.Right;
            l.Y2 = b.Bottom;
            return l;
        }
        /// <summary>
        /// These names treat Y as growing upward: Bottom is Y1 and Top is Y2, unlike RectangleF
        /// where Bottom is the larger Y.
        /// </summary>
        public float Left { get { return X1; } }
        public float Bottom { get { return Y1; } }
        public float Right { get { return X2; } }
        public float Top { get { return Y2; } }
        public float Width { get { return X2 - X1; } }
        public float Height { get { return Y2 - Y1; } }
        public Pointf Point1 { get { return new Pointf(X1, Y1); } }
        public Pointf Point2 { get { return new Pointf(X2, Y2); } }
        public float X1;
        public float Y1;
        public float X2;
        public float Y2;
        public PointF[] GetPoints()
        {
            // Corners are listed walking round the edge, (X1,Y1), (X1,Y2), (X2,Y2), (X2,Y1), so
            // they form a closed quadrilateral.
            PointF[] p = new PointF[4];
            p[0] = new PointF(X1, Y1);
            p[1] = new PointF(X1, Y2);
            p[2] = new PointF(X2, Y2);
            p[3] = new PointF(X2, Y1);
            return p;
        }
        /// <summary>
        /// 返回1包含或重叠，2相交，0空集
        /// </summary>
        /// <param name="box"></param>
        /// <returns></returns>
        public int Intersect(Boundf box)
        {
            // Two intervals overlap when the larger minimum does not exceed the smaller maximum.
            // Touching edges count as overlap: [0,2] and [2,5] give 2 > 2 false, so the method
            // does not return 0 here.
            if (Math.Max(X1, box.X1) > Math.Min(X2, box.X2))
            {
                return 0;
            }

            if (Math.Max(Y1, box.Y1) > Math.Min(Y2, box.Y2))
            {
                return 0;
            }
            // Returns 1 only when the argument lies inside this box. If this box lies inside the
            // argument, the result is 2.
            if (box.X1 >= X1 && box.X2 <= X2 && box.Y1 >= Y1 && box.Y2 <= Y2)
                return 1;
            return 2;
        }
        public int Intersect(Segment l)
        {
            // Segment's bounding box first: 0 means no contact. 1 means the whole segment is
            // inside, so both are final.
            Boundf lb = l.Bound;
            var r = Intersect(lb);
            if (r != 2)
                return r;
            // For a horizontal or vertical segment, its box is the segment itself, so an overlap
            // of the boxes already means contact.
            if (l.Start.X == l.End.X || l.Start.Y == l.End.Y)
                return 2;
            // The test picks the diagonal of this box that crosses the segment's slope. A rising
            // segment tests (Left,Top) against (Right,Bottom), a falling one (Left,Bottom) against
            // (Right,Top). Different Position results, including one corner exactly on the line,
            // mean the line passes through the box; equal results mean it misses.
            if (l.Start.X < l.End.X)
            {
                if (l.Start.Y < l.End.Y)
                {
                    if (l.Position(new Pointf(Left, Top)) != l.Position(new Pointf(Right, Bottom)))
                        return 2;
                }
                else
                {
                    if (l.Position(new Pointf(Left, Bottom)) != l.Position(new Pointf(Right, Top)))
                        return 2;
                }
            }
            else
            {
                if (l.Start.Y < l.End.Y)
                {
                    if (l.Position(new Pointf(Left, Bottom)) != l.Position(new Pointf(Right, Top)))
                        return 2;
                }
                else
                {
                    if (l.Position(new Pointf(Left, Top)) != l.Position(new Pointf(Right, Bottom)))
                        return 2;
                }
            }
            return 0;
        }
        public int Intersect(Arcf arc)
        {
            // The code and its meaning come from Arcf's own test against this box.
            return arc.Intersect(this);
        }
        /// <summary>
        /// 判断是否相交，返回0表示离开没有相交，返回1表示全包含，返回2表示相交
        /// </summary>
        /// <param name="pt"></param>
        /// <param name="r"></param>
        /// <returns></returns>
        public int IntersectDisc(Pointf pt, float r)
        {
            // The disc's bounding square decides 0 and 1 outright: a square inside the box holds
            // the whole disc.
            var re = Intersect(new Boundf(pt, r));
            if (re != 2)
                return re; //2表示可能相交
            if (Contains(pt))
                return 2;
            // With the squares overlapping, a centre level with the box lies at most r from the
            // nearest vertical edge, so the disc reaches it. The next test does the same for
            // horizontal edges.
            if (Y1 <= pt.Y && Y2 >= pt.Y)
                return 2;
            if (X1 <= pt.X && X2 >= pt.X)
                return 2;

            // Otherwise the centre is off a corner. The nearest corner is chosen by the side of
            // the box the centre lies on along each axis.
            Pointf p1;
            if (X1 > pt.X)
            {
                p1 = Y1 > pt.Y ? new Pointf(X1, Y1) : new Pointf(X1, Y2);
            }
            else
            {
                p1 = Y1 > pt.Y ? new Pointf(X2, Y1) : new Pointf(X2, Y2);
            }
            // Squared distances in double avoid a square root. Box (0,0)-(2,2), pt (3,3): with
            // r=1.5, d=2 ≤ 2.25 gives 2; with r=1.4, d=2 > 1.96 gives 0 although the squares
            // overlap.
            Vectorf v = p1 - pt;
            double d = (double)v.X * v.X + (double)v.Y * v.Y;
            double r2 = (double)r * r;
            return d <= r2 ? 2 : 0;
        }

        public override string ToString()
        {
            // Prints the four fields in field order, not as left/top/width/height.
            return string.Format("X1={0},Y1={1}, X2={2},Y2={3}", X1, Y1, X2, Y2);
        }
    }
    /// <summary>
    /// 单精度圆
    /// </summary>
    public struct Circlef
    {
        /// <summary>
        /// Absolute tolerance shared by all Circlef values, used by Intersections for its
        /// concentric and touching tests.
        /// </summary>
        static float m_precision = 8.881784E-16f;
        public Pointf Center;
        public float Radius;

        public Circlef(Pointf cp, float r)
        {
            Center = cp;
            Radius = r;
        }
        public Pointf[] Intersections(Circlef A)
        {
            Vectorf d = A.Center - Center;
            // b is the distance between the two centres.
            float b = d.Length();
            //同心圆
            if (b <= m_precision)
            {
                // Concentric circles return null, equal radii included, rather than any point.
                return null;
            }
            // Touching circles, outside or inside, within m_precision give one point on the line
            // of centres, away from the other centre when this circle touches the larger one from
            // inside.
            if (Math.Abs(b - A.Radius - Radius) < m_precision || Math.Abs(b - Math.Abs(A.Radius - Radius)) < m_precision)
            {
                // Outside touch example: this r=1 at (0,0), A r=2 at (3,0) gives (1,0). Inside:
                // this r=1 at (0,0), A r=2 at (1,0) gives (-1,0).
                var p = (A.Radius > Radius && Math.Abs(b - (A.Radius - Radius)) < m_precision)
                    ? Center - d / b * Radius : Center + d / b * Radius;
                return new Pointf[] { p };
            }
            // Too far apart, or one circle strictly inside the other, gives null.
            if (b > A.Radius + Radius || b < Math.Abs(A.Radius - Radius))
                return null;
            float rr = Radius * Radius;
            // c is the fraction of d from Center to the chord midpoint, ((r²−R²)/b² + 1)/2. For
            // r=R=5 and b=6: c=0.5, ee=3, ff=√(25−9)=4.
            float c = ((rr - A.Radius * A.Radius) / (b * b) + 1f) / 2f;
            Vectorf dd = d * c;
            float ee = dd.Length();
            float ff = (float)Math.Sqrt(rr - ee * ee);
            // The two points are Center+dd offset by gg, which is the unit direction's R90 scaled
            // by the half-chord ff, taken with both signs.
            Vectorf ff2 = d / b;
            Vectorf gg = ff2.R90 * ff;
            return new Pointf[]
            {
                Center+(dd-gg),
                Center+(gg+dd)
            };
        }
        /// <summary>
        /// 切线，通过pt作圆的切线
        /// </summary>
        /// <param name="pt"></param>
        public Pointf[] Tangent(Pointf pt)
        {
            // A non-positive radius has no tangents.
            if (Radius <= 0)
                return null;
            Vectorf dpt = pt - Center;
            float L = dpt.Length();
            // A point inside the circle gives null. A point exactly on it (float equality) gives
            // only the point itself, since Center+dpt equals pt.
            if (L < Radius)
                return null;
            if (L == Radius)
            {
                return new Pointf[] { Center + dpt };
            }
            // Thales: the tangent points lie on the circle over the segment from the centre to pt.
            Circlef c = new Circlef(Center + dpt / 2, L / 2);
            return Intersections(c);
        }
        /// <summary>
        /// 和直线相交
        /// </summary>
        /// <param name="sp"></param>
        /// <param name="v"></param>
        /// <returns></returns>
        public Pointf[] IntersectPoint(Pointf sp, Vectorf v)
        {
            // Converts to Circle2d and a Line2d built from direction v through sp, and lets that
            // type compute. A null result passes through, and each point is cast back to Pointf.
            Circle2d c = new Circle2d((Point2d)Center, Radius);
            var n = c.IntersectPoint(new Line2d((Vector2d)v, (Point2d)sp));
            if (n == null)
                return null;
            Pointf[] points = new Pointf[n.Length];
            for (int i = 0; i < n.Length; i++)
                points[i] = (Pointf)n[i];
            return points;

        }
    }
    /// <summary>
    /// 单精度的矩阵
    /// </summary>
    public struct MatrixF
    {
        /// <summary>
        /// The element order is the one GDI+ Matrix takes and returns in Elements, with M31 and M32
        /// as the offsets.
        /// </summary>
        public MatrixF(float m11, float m12, float m21, float m22, float m31, float m32)
        {
            M11 = m11;
            M12 = m12;
            M21 = m21;
            M22 = m22;
            M31 = m31;
            M32 = m32;
        }
        /// <summary>
        /// 转换到GDI+的矩阵
        /// </summary>
        /// <param name="m"></param>
        /// <returns></returns>
        public static implicit operator System.Drawing.Drawing2D.Matrix(MatrixF m)
        {
            // Same order as the constructor, so converting to Matrix and back through Elements
            // keeps all six values.
            return new System.Drawing.Drawing2D.Matrix(m.M11, m.M12, m.M21, m.M22, m.M31, m.M32);
        }
        /// <summary>
        /// 从GDI+的矩阵转换
        /// </summary>
        /// <param name="m"></param>
        /// <returns></returns>
        public static implicit operator MatrixF(System.Drawing.Drawing2D.Matrix m)
        {
            float[] e = m.Elements;
            return new MatrixF(e[0], e[1], e[2], e[3], e[4], e[5]);
        }

        public static MatrixF Translation(float x, float y)
        {
            return new MatrixF(1, 0, 0, 1, x, y);
        }
        public static MatrixF Identity
        {
            get { return new MatrixF(1, 0, 0, 1, 0, 0); }
        }
        public static MatrixF Scale(float x, float y, PointF center)
        {
            // The offsets keep center fixed: M11·cx + M31 = x·cx + cx − x·cx = cx.
            return new MatrixF(x, 0, 0, y, center.X - x * center.X, center.Y - y * center.Y);
        }
        public static MatrixF Scale(float x, float y)
        {
            return new MatrixF(x, 0, 0, y, 0, 0);
        }
        public static MatrixF Rotation(float angle)
        {
            // angle is in radians. With the point operator, Rotation(π/2) maps (1,0) to about
            // (0,1).
            float cos = (float)Math.Cos(angle);
            float sin = (float)Math.Sin(angle);
            return new MatrixF(cos, -sin, sin, cos, 0, 0);
        }
        public bool IsIdentity
        {
            get
            {
                // Exact float comparisons, so a product that is only nearly identical reports
                // false.
                return M11 == 1f && M12 == 0 && M21 == 0 && M22 == 1 && M31 == 0 && M32 == 0;
            }
        }
        public static MatrixF operator *(MatrixF a, MatrixF b)
        {
            // Sums are formed in double and rounded once to float. a's offset row passes through
            // b's linear part before b's offsets are added: Translation(1,0)*Scale(2,2) gives
            // M31=2.
            return new MatrixF(
                (float)((double)a.M11 * b.M11 + (double)a.M12 * b.M21),
                (float)((double)a.M11 * b.M12 + (double)a.M12 * b.M22),
                (float)((double)a.M21 * b.M11 + (double)a.M22 * b.M21),
                (float)((double)a.M21 * b.M12 + (double)a.M22 * b.M22),
                (float)((double)a.M31 * b.M11 + (double)a.M32 * b.M21 + b.M31),
                (float)((double)a.M31 * b.M12 + (double)a.M32 * b.M22 + b.M32)
                );
        }
        public static Pointf operator *(MatrixF m, Pointf pt)
        {
            // x' = M11·x + M12·y + M31 and y' = M21·x + M22·y + M32.
            return new Pointf(
                (float)((double)m.M11 * pt.X + (double)m.M12 * pt.Y + m.M31),
                (float)((double)m.M21 * pt.X + (double)m.M22 * pt.Y + m.M32)
                );
        }
        /// <summary>
        /// 不允许偏移
        /// </summary>
        /// <param name="m"></param>
        /// <param name="pt"></param>
        /// <returns></returns>
        public static Vectorf operator *(MatrixF m, Vectorf pt)
        {
            // For example, Translation(5,5) leaves any vector unchanged.
            return new Vectorf(
               (float)((double)m.M11 * pt.X + (double)m.M12 * pt.Y),
               (float)((double)m.M21 * pt.X + (double)m.M22 * pt.Y)
               );
        }


        public float M11, M12, M21, M22, M31, M32;
    }
    /// <summary>
    /// Lets property grids and designers build a VertexF from text through VertexFConverter.
    /// </summary>
    [System.ComponentModel.TypeConverter(typeof(VertexFConverter))]
    public struct VertexF
    {
        /// <summary>
        /// Bulge belongs to the segment from this vertex to the next; zero means a straight
        /// segment.
        /// </summary>
        public Pointf Point;
        public float Bulge;
        public VertexF(Pointf pt, float b)
        {
            Point = pt;
            Bulge = b;
        }
        public VertexF(double x, double y)
        {
            Point = new Pointf((float)x, (float)y);
            Bulge = 0;
        }
        public VertexF(float x, float y)
        {
            Point = new Pointf(x, y);
            Bulge = 0;
        }
        public static VertexF operator +(VertexF p, Vectorf v)
        {
            return new VertexF(p.Point + v, p.Bulge);
        }
        public static VertexF operator -(VertexF p, Vectorf v)
        {
            return new VertexF(p.Point - v, p.Bulge);
        }
        /// <summary>
        /// These write into this value's Point; on a copy taken from a list they leave the stored
        /// element unchanged.
        /// </summary>
        public float X { get { return Point.X; } set { Point.X = value; } }
        public float Y { get { return Point.Y; } set { Point.Y = value; } }


        public override string ToString()
        {
            // Prints x, y and bulge in the order VertexFConverter reads them back.
            return Point.X + "," + Point.Y + "," + Bulge;
        }
        public static System.Drawing.Drawing2D.GraphicsPath CreatePath(IList<VertexF> pts, bool close = false)
        {
            // Fewer than two vertices produce no path at all, not an empty one.
            if (pts == null || pts.Count < 2)
                return null;
            var path = new System.Drawing.Drawing2D.GraphicsPath();
            path.StartFigure();
            VertexF p0;
            // Open paths start at 1, pairing each vertex with its predecessor. Closed paths start
            // at 0, so the first pass handles the segment from the last vertex back to the first.
            for (int i = close ? 0 : 1; i < pts.Count; i++)
            {
                p0 = (i == 0) ? pts[pts.Count - 1] : pts[i - 1];
                if (p0.Bulge == 0)
                {
                    // The straight closing segment at i==0 is not added here; CloseFigure at the
                    // end draws it.
                    if (i > 0)
                        path.AddLine((PointF)p0.Point, (PointF)pts[i].Point);
                    continue;
                }
                // The arc runs from p0 to pts[i] with p0's bulge; if Arcf gives no positive
                // radius, nothing is added for that segment.
                var arc = new Arcf(new Pointf(p0.Point.X, p0.Point.Y), new Pointf(pts[i].Point.X, pts[i].Point.Y), p0.Bulge);
                if (arc.Radius > 0)
                {
                    var ct = arc.Center;
                    var r = arc.Radius;
                    float d = r * 2;
                    // The rectangle is the square around the arc's circle. A positive bulge starts
                    // at EAngle with a negative sweep, a negative one at SAngle with a positive
                    // sweep, both passed through Overt.TODU.
                    path.AddArc(new RectangleF(ct.X - r, ct.Y - r, d, d), Overt.TODU(p0.Bulge > 0 ? arc.EAngle : arc.SAngle), Overt.TODU(p0.Bulge > 0 ? -arc.TotalAngle : arc.TotalAngle));
                }

            }
            if (close)
                path.CloseFigure();
            return path;
        }
        static int OFF_1(System.Collections.Generic.List<VertexF> points, VertexF p1, VertexF p2, VertexF p3)
        {
            var segs = new List<int>();
            segs.Add(0);
            segs.Add(1);
            segs.Add(2);
            segs.Add(3);
            segs.Add(4);
            return segs.Count;
        }
        /// <summary>
        /// 二维折线的偏移线
        /// </summary>
        /// <param name="pts"></param>
        /// <param name="close"></param>
        /// <param name="off"></param>
        public static void PolylineOff(IList<VertexF> pts, bool close, float off)
        {
            var pts2 = new List<VertexF>(pts.Count);//新顶点
            var l = pts.Count;
            if (!close)
                l--;
            for (int i = 0; i < l; i++)
            {
                var p1 = pts[i];
                VertexF p2;
                if (i != pts.Count - 1)
                    p2 = pts[i + 1];
                else
                    p2 = pts[0];
            }
        }
    }
    public class PointfConverter : System.ComponentModel.TypeConverter
    {
        public override object ConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            if (value is string)
            {
                // At least two numbers make a point from the first two; anything else, non-string
                // input included, yields the default Pointf.
                var ss = Text.ToArray<double>((string)value);
                if (ss.Count > 1)
                    return new Pointf((float)ss[0], (float)ss[1]);
            }
            return new Pointf();
        }
    }
    public class VertexFConverter : System.ComponentModel.TypeConverter
    {
        public override object ConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            if (value is string)
            {
                var ss = Text.ToArray<double>((string)value);
                if (ss.Count > 1)
                {
                    var r = new VertexF(ss[0], ss[1]);
                    // A third number becomes Bulge and further numbers are ignored; without it the
                    // bulge stays 0 from the constructor.
                    if (ss.Count > 2)
                        r.Bulge = (float)ss[2];
                    return r;
                }
            }
            return new VertexF();
        }
    }
    public struct Segment
    {
        public Pointf Start, End;
        public Segment(Pointf sp, Pointf ep)
        {
            Start = sp;
            End = ep;
        }
        public Segment(float x1, float y1, float x2, float y2)
        {
            Start = new Pointf(x1, y1);
            End = new Pointf(x2, y2);
        }
        public Vectorf Vector
        {
            get { return End - Start; }
        }
        /// <summary>
        /// Built with the two-point Boundf constructor, so corners are ordered whatever the
        /// segment's direction.
        /// </summary>
        public Boundf Bound { get { return new Boundf(Start, End); } }
        /// <summary> 
        /// 点在直线的哪一侧 1,-1
        /// </summary>
        /// <param name="pt"></param>
        /// <returns></returns>
        public int Position(Pointf pt)
        {
            // Cross product of End−Start with pt−Start in double. For Start (0,0), End (1,0), pt
            // (0,1): C=1 gives 1 for a point to the left with Y up. A collinear point, or any
            // point when Start equals End, gives 0.
            double A = End.X - Start.X;
            double B = End.Y - Start.Y;
            double A1 = pt.X - Start.X;
            double B1 = pt.Y - Start.Y;
            double C = A * B1 - B * A1;
            if (C != 0)
                return C > 0 ? 1 : -1;
            return 0;
        }

        public int Intersect(Segment sm)
        {
            return 0;
        }
    }
}
