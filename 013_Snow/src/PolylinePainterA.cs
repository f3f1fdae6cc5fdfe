/*
 * Cross-hatches a closed outline by casting two families of parallel straight lines across its
 * bounding box and passing each inside span to a callback. Each FillPolyline steps line origins
 * along the box edges, and its Draw helper intersects one line with every edge, sorts the hits and
 * hands them to draw in pairs. One overload takes plain vertices joined by straight edges. The
 * other takes PolyPoint vertices and turns an edge into an arc when the start point's C is
 * non-zero and Arc2d.CreatorArc succeeds. A true return from draw stops all remaining lines at
 * once.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grand;

namespace Snow
{
    static class PolylinePainterA
    {
        /// <summary>
        /// 填充表格线
        /// </summary>
        /// <param name="z">图元缩放</param>
        internal static void FillPolyline(IList<Grand.Point2d> pts, double z, Func<Grand.Point2d, Grand.Point2d, bool> draw)
        {
            Grand.Bound2d bd = new Grand.Bound2d(pts);
            //扫描线的像素宽度
            double len = z * 5;
            //两条线的距离
            double jj = z * 10;
            // Origins start len = 5z in from the lower-left corner and advance by jj = 10z, first
            // along the bottom edge to the right and then up the left edge; the second pass walks
            // the bottom edge leftward from the lower-right corner and then up the right edge.
            Point2d pt1 = new Point2d(bd.X1 + len, bd.Y1);
            Point2d pt2 = new Point2d(bd.X1, bd.Y1 + len);
            while (pt1.X < bd.X2)
            {
                // This Draw treats the vector as the line's normal, so Angle135 here and Angle45
                // below give the two hatch directions.
                if (Draw(pt1, Vector2d.Angle135, pts, draw)) return;
                pt1.X += jj;
            }
            while (pt2.Y < bd.Y2)
            {
                if (Draw(pt2, Vector2d.Angle135, pts, draw)) return;
                pt2.Y += jj;
            }
            pt1 = new Grand.Point2d(bd.X2 - len, bd.Y1);
            pt2 = new Grand.Point2d(bd.X2, bd.Y1 + len);
            while (pt1.X > bd.X1)
            {
                if (Draw(pt1, Vector2d.Angle45, pts, draw)) return;
                pt1.X -= jj;
            }
            while (pt2.Y < bd.Y2)
            {
                if (Draw(pt2, Vector2d.Angle45, pts, draw)) return;
                pt2.Y += jj;
            }
        }
        /// <summary>
        /// Side test: n·(p − pt) is positive, negative or zero as vertex p lies on one side of the
        /// line through pt, on the other, or on it. j wraps to the last vertex when i is 0, so the
        /// closing edge is included.
        /// </summary>
        static bool Draw(Grand.Point2d pt, Grand.Vector2d n, IList<Grand.Point2d> pts, Func<Grand.Point2d, Grand.Point2d, bool> draw)
        {
            //枚举曲线交点，排序
            List<Grand.Point2d> xs = new List<Grand.Point2d>();
            for (int i = 0; i < pts.Count; i++)
            {
                int j = i == 0 ? pts.Count - 1 : i - 1;
                double d1 = n * (pts[j] - pt), d2 = n * (pts[i] - pt);
                int a1 = d1 > 0 ? 1 : (d1 < 0 ? -1 : 0), a2 = d2 > 0 ? 1 : (d2 < 0 ? -1 : 0);
                // Edges wholly on one side, or lying along the line, add nothing.
                if (a1 == a2) continue;
                // A vertex exactly on the line is added only by the edge whose other end is on the
                // positive side. A vertex between one positive and one negative neighbour
                // therefore counts once, one with two positive neighbours twice and one with two
                // negative neighbours not at all, which keeps the count even.
                if (a1 == 0)
                {
                    if (a2 > 0) xs.Add(pts[j]);
                }
                else if (a2 == 0)
                {
                    if (a1 > 0) xs.Add(pts[i]);
                }
                else
                {
                    // Interpolation factor from the signed distances: d1 = 2 and d2 = -6 give t =
                    // 2 / 8 = 0.25, a quarter of the way from pts[j] to pts[i].
                    double t = d1 / (d1 - d2);
                    xs.Add(pts[j] + (pts[i] - pts[j]) * t);
                }
            }
            if (xs.Count > 1)
            {
                // Hits are ordered with Point2d's comparison operators and taken in pairs, first
                // with second and third with fourth, each pair being one span inside the outline;
                // an unpaired last hit is skipped.
                xs.Sort((a, b) => a < b ? -1 : (a > b ? 1 : 0));
                for (int i = 0; i < xs.Count; i += 2)
                {
                    if (i + 1 >= xs.Count) break;
                    if (draw(xs[i], xs[i + 1]))
                        return true;
                }
            }
            return false;
        }
        /// <summary>
        /// 填充表格线
        /// </summary>
        /// <param name="z">图元缩放</param>
        internal static void FillPolyline(IList<PolyPoint> pts, double z, Func<Grand.Point2d, Grand.Point2d, bool> draw)
        {
            //创建曲线列表线，以二维包围盒
            Grand.Bound2d bd = Grand.Bound2d.Infinity;
            // Edge i runs from pts[j] to pts[i]; the start point's C selects an arc, and a null
            // CreatorArc result falls back to a straight segment. Arc bounds are merged so bulges
            // beyond the vertices still lie inside the swept box.
            List<Linear2d> ls = new List<Linear2d>(pts.Count + 1);

            for (int i = 0; i < pts.Count; i++)
            {
                int j = i == 0 ? pts.Count - 1 : i - 1;
                PolyPoint ppt1 = pts[j], ppt2 = pts[i];
                if (ppt1.C == 0)
                {
                    ls.Add(new SegmentLine2d(ppt1.X, ppt1.Y, ppt2.X, ppt2.Y));
                    bd.Add(ppt1.To2d()); bd.Add(ppt2.To2d());
                    continue;
                }
                Arc2d? e = Arc2d.CreatorArc(ppt1.To2d(), ppt2.To2d(), ppt1.C);
                if (e == null)
                {
                    ls.Add(new SegmentLine2d(ppt1.X, ppt1.Y, ppt2.X, ppt2.Y));
                    bd.Add(ppt1.To2d()); bd.Add(ppt2.To2d());
                    continue;
                }
                ls.Add(e.Value);
                bd.Merge(e.Value.Bounds());
            }
            /*扫描线的像素宽度*/
            double jj = z * 5;
            /*两条线的距离*/
            double len = z * 10;

            // Here jj = 5z is the start inset and len = 10z the spacing, the reverse of the names
            // in the other overload, though the values are the same.
            Grand.Point2d pt1 = new Grand.Point2d(bd.X1 + jj, bd.Y1);
            Grand.Point2d pt2 = new Grand.Point2d(bd.X1, bd.Y1 + jj);
            while (pt1.X < bd.X2)
            {
                // This Draw takes the line's direction rather than its normal, so Angle45 comes
                // first here.
                if (Draw(pt1, Grand.Vector2d.Angle45, ls, draw)) return;
                pt1.X += len;
            }
            while (pt2.Y < bd.Y2)
            {
                if (Draw(pt2, Grand.Vector2d.Angle45, ls, draw)) return;
                pt2.Y += len;
            }
            pt1 = new Grand.Point2d(bd.X2 - jj, bd.Y1);
            pt2 = new Grand.Point2d(bd.X2, bd.Y1 + jj);
            while (pt1.X > bd.X1)
            {
                if (Draw(pt1, Grand.Vector2d.Angle135, ls, draw)) return;
                pt1.X -= len;
            }
            while (pt2.Y < bd.Y2)
            {
                if (Draw(pt2, Grand.Vector2d.Angle135, ls, draw)) return;
                pt2.Y += len;
            }
        }
        /// <summary>
        /// v is the line's direction: it builds the Line2d used for arc intersections, and
        /// v.Rotate90() is the normal for the segment side test, which uses the same on-line vertex
        /// rule as the point-list overload.
        /// </summary>
        static bool Draw(Grand.Point2d pt, Grand.Vector2d v, List<Grand.Linear2d> ls, Func<Grand.Point2d, Grand.Point2d, bool> draw)
        {
            //枚举曲线交点，排序
            List<Grand.Point2d> xs = new List<Grand.Point2d>();
            Vector2d v2 = v.Rotate90();
            for (int i = 0; i < ls.Count; i++)
            {
                if (ls[i] is Grand.SegmentLine2d)
                {
                    Grand.SegmentLine2d xx = (Grand.SegmentLine2d)ls[i];
                    double d1 = v2 * (xx.StartPoint - pt), d2 = v2 * (xx.EndPoint - pt);
                    int a1 = d1 > 0 ? 1 : (d1 < 0 ? -1 : 0), a2 = d2 > 0 ? 1 : (d2 < 0 ? -1 : 0);
                    if (a1 == a2) continue;
                    if (a1 == 0)
                    {
                        if (a2 > 0) xs.Add(xx.StartPoint);
                    }
                    else if (a2 == 0)
                    {
                        if (a1 > 0) xs.Add(xx.EndPoint);
                    }
                    else
                    {
                        double t = d1 / (d1 - d2);
                        xs.Add(xx.StartPoint + (xx.EndPoint - xx.StartPoint) * t);
                    }
                }
                else
                {
                    Grand.Arc2d xx = (Grand.Arc2d)ls[i];
                    Grand.Point2d[] points = xx.IntersectPoint(new Grand.Line2d(v, pt));
                    // A null result from an arc adds no hits.
                    if (points != null) xs.AddRange(points);
                }
            }
            if (xs.Count > 1)
            {
                xs.Sort((a, b) => a < b ? -1 : (a > b ? 1 : 0));
                for (int i = 0; i < xs.Count; i += 2)
                {
                    if (i + 1 >= xs.Count) break;
                    if (draw(xs[i], xs[i + 1]))
                        return true;
                }
            }
            return false;
        }
    }
}
