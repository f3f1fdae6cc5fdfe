/*
 * Defines float geometry value types. VertexF pairs a point with a bulge, and CreatePath turns a
 * vertex list into a GDI+ GraphicsPath. For each edge, CreatePath reads the starting vertex's
 * bulge to choose between a straight line and an arc built through Arcf. Segment classifies points
 * against a directed segment by cross product. OLine precomputes a line's direction, perpendicular
 * and length so points can be projected into line-local coordinates.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.CompilerServices;

namespace Forming {
    /// <summary>
    /// 边点结构[浮点型]
    ///  Point: X;Y
    ///  Bulge: 弧顶高
    /// </summary>
    public struct VertexF {
        public Pointf Point;
        /// <summary>
        /// Bulge belongs to the edge that starts at this vertex. Zero means a straight edge to the
        /// next vertex. Any other value means an arc, whose sweep direction CreatePath picks by the
        /// sign.
        /// </summary>
        public float Bulge;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public VertexF(Pointf pt, float b) {
            Point = pt;
            Bulge = b;
        }

        /// <summary>
        /// The doubles are narrowed to float, and the bulge is zero, so the vertex starts a
        /// straight edge.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public VertexF(double x, double y) {
            Point = new Pointf((float)x, (float)y);
            Bulge = 0;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public VertexF(float x, float y) {
            Point = new Pointf(x, y);
            Bulge = 0;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static VertexF operator +(VertexF p, Vectorf v) {
            return new VertexF(p.Point + v, p.Bulge);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static VertexF operator -(VertexF p, Vectorf v) {
            return new VertexF(p.Point - v, p.Bulge);
        }

        public float X { [MethodImpl(MethodImplOptions.NoInlining)] get => Point.X; [MethodImpl(MethodImplOptions.NoInlining)] set => Point.X = value; }

        public float Y { [MethodImpl(MethodImplOptions.NoInlining)] get => Point.Y; [MethodImpl(MethodImplOptions.NoInlining)] set => Point.Y = value; }

        /// <summary>
        /// VertexF序列生成GraphicsPath
        /// </summary>
        /// <param name="pts">VertexF序列</param>
        /// <param name="close">闭合</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static GraphicsPath CreatePath(IList<VertexF> pts, bool close = false) {
            // Fewer than two vertices cannot form an edge, so null is returned instead of an empty
            // path, and callers must check for it.
            if (pts == null || pts.Count < 2) {
                return null;
            }

            GraphicsPath npath = new GraphicsPath();
            npath.StartFigure();
            // With close set, the loop starts at 0, where the previous vertex wraps to the last
            // one, so the closing edge from last to first is also processed. Open paths start at 1
            // and have no closing edge.
            for (int i = close ? 0 : 1; i < pts.Count; i++) {
                VertexF sp = i == 0 ? pts[pts.Count - 1] : pts[i - 1];
                if (sp.Bulge == 0)  //直线段
                {
                    // A straight closing edge (i == 0) is not added here, because CloseFigure
                    // below draws it.
                    if (i > 0) {
                        npath.AddLine((PointF)sp.Point, (PointF)pts[i].Point);
                    }
                } else {
                    Arcf arc = new Arcf(new Pointf(sp.Point.X, sp.Point.Y), new Pointf(pts[i].Point.X, pts[i].Point.Y), sp.Bulge);
                    // Arcs whose radius is not positive add nothing to the path.
                    if (arc.Radius > 0) {
                        Pointf center = arc.Center;
                        float r = (float)arc.Radius;
                        float cr = r * 2;
                        // AddArc takes the circle's bounding square, so a center of (5,5) with r =
                        // 3 gives the rectangle (2,2,6,6). A positive bulge starts at SAngle and
                        // sweeps TotalAngle. A negative bulge starts at EAngle and sweeps back by
                        // TotalAngle. Both angles pass through MathUtil.TODU first.
                        npath.AddArc(new RectangleF((float)center.X - r, (float)center.Y - r, cr, cr),
                            MathUtil.TODU(sp.Bulge > 0 ? arc.SAngle : arc.EAngle),
                            MathUtil.TODU(sp.Bulge > 0 ? arc.TotalAngle : -arc.TotalAngle));
                    }
                }
            }

            if (close) {
                // CloseFigure joins the current point back to the figure's first point.
                npath.CloseFigure();
            }

            return npath;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static int Position(List<VertexF> points, VertexF a, VertexF b, VertexF c) {
            List<int> r = new List<int> { 0, 1, 2, 3, 4 };
            return r.Count;
        }

        /// <summary>
        /// 多边形偏移
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void PolylineOff(IList<VertexF> pts, bool close, float off) {
            List<VertexF> points = new List<VertexF>(pts);
            int n = pts.Count;
            if (!close) {
                n -= 1;
            }

            for (int i = 0; i < n; i++) {
                VertexF a = points[i];
                if (i != pts.Count - 1) {
                    VertexF b = points[i + 1];
                } else {
                    VertexF b = points[0];
                }
            }
        }
    }

    /// <summary>
    /// 线段结构
    /// </summary>
    public struct Segment {

        public Pointf Start;
        public Pointf End;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Segment(Pointf sp, Pointf ep) {
            Start = sp;
            End = ep;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Segment(float x1, float y1, float x2, float y2) {
            Start = new Pointf(x1, y1);
            End = new Pointf(x2, y2);
        }

        /// <summary>
        /// Vector points from Start to End, and Bound is built from the same two endpoints.
        /// </summary>
        public Vectorf Vector { [MethodImpl(MethodImplOptions.NoInlining)] get { return End - Start; } }

        public Boundf Bound { [MethodImpl(MethodImplOptions.NoInlining)] get { return new Boundf(Start, End); } }

        /// <summary>
        /// 点与线段位置关系
        /// </summary>
        /// <returns>-1 左侧，0 线段上，1 右侧</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int Position(Pointf pt) {
            double dx = this.End.X - this.Start.X; 
            double dy = this.End.Y - this.Start.Y;
            double dx1 = pt.X - this.Start.X;
            double dy1 = pt.Y - this.Start.Y;
            // This is the z component of the cross product of the segment direction and the
            // start-to-point vector. For example, Start (0,0), End (1,0) and pt (0,1) give dx=1,
            // dy=0, dx1=0, dy1=1 and cross=1, so 1 is returned. Only an exactly zero product
            // yields 0. The test is against the infinite line through Start and End, not the
            // segment's extent.
            double cross = dx * dy1 - dy * dx1;
            if (cross != 0) {
                return cross > 0 ? 1 : -1;
            } else {
                return 0;

            }
        }

        /// <summary>
        /// 线段相交
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int Intersect(Segment sm) {
            return 0;
        }
    }

    [SuppressMessage("Style", "IDE1006:Naming Styles")]
    public struct OLine {
        Pointf start;
        Pointf end;

        Vectorf v;
        Vectorf vr90;
        float olen;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public OLine(Pointf sp, Pointf ep) {
            start = sp;
            end = ep;
            // vr90 briefly holds the raw difference ep - sp. olen is v dotted with that
            // difference, which equals the length when Normal returns the unit direction. Only
            // after that is vr90 replaced by v.R90, so this order must be kept.
            vr90 = ep - sp;
            v = vr90.Normal();
            olen = v * vr90;
            vr90 = v.R90;
        }

        /// <summary>
        /// 直线长度
        /// </summary>
        public float Length => (float)olen;

        public Pointf Start => start;

        public Pointf End => end;

        [MethodImpl(MethodImplOptions.NoInlining)]
        private Vectorf GetV() => v;

        [MethodImpl(MethodImplOptions.NoInlining)]
        private Vectorf GetVr90() => vr90;

        /// <summary>
        /// Projects pt - start onto v, giving pt's position along the line measured from start.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public float Sorts(Pointf pt) => (float)(v * (pt - start));

        /// <summary>
        /// Projects pt - start onto vr90, giving pt's signed offset across the line.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public float Vertical(Pointf pt) => (float)(vr90 * (pt - start));

        /// <summary>
        /// Returns pt in line-local coordinates (u along, z across) only if it lies in a box
        /// reaching left before start, right past the end, top along vr90 and bottom against it;
        /// otherwise it returns null. With olen = 10, left = right = 2 and top = bottom = 1, a
        /// point at u = 11, z = 0.5 gives (11, 0.5), while u = 13 gives null.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Vectorf? Contains(Pointf pt, float left, float right, float top, float bottom) {
            Vectorf vp = pt - start;
            float u = (float)(v * vp);
            if (u < -left) {
                return null;
            }

            if (u > olen + right) {
                return null;
            }

            float z = (float)(vr90 * vp);
            if (z < -bottom) {
                return null;
            }

            if (z > top) {
                return null;
            }

            return new Vectorf(u, z);
        }
    }
}
