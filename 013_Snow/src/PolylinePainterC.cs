/*
 * Fills a closed outline with dashes along rows and columns on a grid of step jj = 7z. Each dash
 * is len = 5z long, leaving a 2z gap before the next. One FillPolyline takes straight-edged
 * vertices and uses DrawX and DrawY with precomputed slopes. The other takes PolyPoint vertices,
 * builds segments and arcs, and uses the general Draw, which intersects an axis-aligned line with
 * each piece. Both start rows and columns at the same grid-aligned origin, pair sorted crossings
 * into inside spans and clip every dash to them. A true return from draw stops the fill.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grand;

namespace Snow
{
    /// <summary>图案填充</summary>
    public static class PolylinePainterC
    {
        /// <summary>
        /// 在图形区域内填充直线
        /// </summary>
        /// <param name="len">直线的扫描宽度</param>
        /// <param name="pt">直线的位置</param>
        static bool DrawX(Grand.Point2d pt, double[] fns, IList<Grand.Point2d> pts, double jj, double len, Func<Grand.Point2d, Grand.Point2d, bool> draw)
        {
            // Crossings use a half-open rule: an edge counts only when one end is above pt.Y and
            // the other at or below it. A vertex on the row therefore counts once, horizontal
            // edges are skipped, and vertical edges give their own X.
            List<double> xs = new List<double>();
            for (int i = 0; i < pts.Count; i++)
            {
                int j = i == 0 ? pts.Count - 1 : i - 1;
                Grand.Point2d pt1 = pts[j], pt2 = pts[i];
                if (pt1 == pt2) continue;
                if (pt1.Y > pt.Y && pt2.Y > pt.Y) continue;
                if (pt1.Y <= pt.Y && pt2.Y <= pt.Y) continue;
                if (pt1.X == pt2.X)
                {
                    xs.Add(pt1.X);
                    continue;
                }
                // t is the X run for the height difference: for the edge (2,1) to (5,7) the slope
                // is 2, so at row Y = 4 this gives t = 1.5 and x = 3.5.
                double t = (pt.Y - pt1.Y) / fns[i];
                xs.Add(pt1.X + t);
            }
            if (xs.Count < 2) return false;
            xs.Sort();
            double px = pt.X;
            for (int i = 1; i < xs.Count; i += 2)
            {
                double x1 = xs[i - 1];
                double x2 = xs[i];
                // Each dash runs from px to px + len rather than being centred on px, and is
                // clipped to [x1, x2]. With x1 = 10, x2 = 20, len = 5, jj = 7 and px = 2, the loop
                // draws [10,14] and [16,20] and leaves px at 30 for the next span.
                while (px - len < x2)
                {
                    double xx1 = px;
                    double xx2 = px + len;
                    if (xx1 < x2 && xx2 > x1)
                    {
                        xx1 = Math.Max(x1, xx1);
                        xx2 = Math.Min(x2, xx2);
                        if (draw(new Grand.Point2d(xx1, pt.Y), new Grand.Point2d(xx2, pt.Y)))
                            return true;
                    }
                    px += jj;
                }
            }
            return false;
        }
        /// <summary>
        /// 在图形区域内填充直线
        /// </summary>
        /// <param name="len">直线的扫描宽度</param>
        /// <param name="pt">直线的位置</param>
        static bool DrawY(Grand.Point2d pt, double[] fns, IList<Grand.Point2d> pts, double jj, double len, Func<Grand.Point2d, Grand.Point2d, bool> draw)
        {
            List<double> ys = new List<double>();
            for (int i = 0; i < pts.Count; i++)
            {
                int j = i == 0 ? pts.Count - 1 : i - 1;
                Grand.Point2d pt1 = pts[j], pt2 = pts[i];
                if (pt1 == pt2) continue;
                if (pt1.X > pt.X && pt2.X > pt.X) continue;
                if (pt1.X <= pt.X && pt2.X <= pt.X) continue;
                if (pt1.Y == pt2.Y)
                {
                    ys.Add(pt1.Y);
                    continue;
                }
                // The X distance times the slope gives the Y rise along the edge.
                double t = (pt.X - pt1.X) * fns[i];
                ys.Add(pt1.Y + t);
            }
            if (ys.Count < 2) return false;
            ys.Sort();
            double py = pt.Y;
            for (int i = 1; i < ys.Count; i += 2)
            {
                double y1 = ys[i - 1];
                double y2 = ys[i];
                while (py - len < y2)
                {
                    // Vertical dashes run from py to py + len and are clipped to [y1, y2].
                    double yy1 = py;
                    double yy2 = py + len;
                    if (yy1 < y2 && yy2 > y1)
                    {
                        yy1 = Math.Max(y1, yy1);
                        yy2 = Math.Min(y2, yy2);
                        if (draw(new Grand.Point2d(pt.X, yy1), new Grand.Point2d(pt.X, yy2)))
                            return true;
                    }
                    py += jj;
                }
            }
            return false;
        }

        /// <summary>
        /// 在图片区域内填充表格线
        /// </summary>
        /// <param name="z">缩放比例</param>
        /// <param name="draw">返回为真，停止扫描；返回为假，继续扫描</param>
        public static void FillPolyline(IList<Grand.Point2d> pts, double z, Func<Grand.Point2d, Grand.Point2d, bool> draw)
        {
            //创建曲线列表线，以二维包围盒
            Grand.Bound2d bd = Grand.Bound2d.Infinity;
            // fns[i] is dy/dx of edge j→i and stays 0 for horizontal and vertical edges, which
            // DrawX and DrawY handle without the slope.
            double[] fns = new double[pts.Count];
            for (int i = 0; i < pts.Count; i++)
            {
                int j = i == 0 ? pts.Count - 1 : i - 1;
                Grand.Vector2d v = pts[i] - pts[j];
                if (v.X != 0 && v.Y != 0)
                    fns[i] = v.Y / v.X;
                bd.Add(pts[i]);
            }

            // A z below 1 is raised to 1, so dashes are never shorter than 5 units and the step is
            // never under 7.
            if (z < 1) z = 1;
            /*扫描线的像素宽度*/
            double len = z * 5;
            /*两条线的距离*/
            double jj = z * 7;

            // The origin is X1/jj truncated toward zero, times jj, minus len: with z = 1 and X1 =
            // 30, 30/7 ≈ 4.29 truncates to 4, and 28 − 5 = 23. Every row starts at the same bpx,
            // so dashes line up from row to row.
            double px = bd.X1 / jj, py = bd.Y1 / jj;
            px = Math.Truncate(px) * jj - len;
            py = Math.Truncate(py) * jj - len;
            double bpx = px, bpy = py;
            while (bpy < bd.Y2)
            {
                if (DrawX(new Grand.Point2d(bpx, bpy), fns, pts, jj, len, draw)) return;
                bpy += jj;
            }
            // Columns restart from the same origin, so the vertical dashes fall on the same 7z
            // grid as the horizontal ones.
            bpx = px; bpy = py;
            while (bpx < bd.X2)
            {
                if (DrawY(new Grand.Point2d(bpx, bpy), fns, pts, jj, len, draw)) return;
                bpx += jj;
            }
        }

        /// <summary>
        /// 在图片区域内填充表格线
        /// </summary>
        /// <param name="z">缩放比例</param>
        /// <param name="draw">返回为真，停止扫描；返回为假，继续扫描</param>
        public static void FillPolyline(IList<PolyPoint> pts, double z, Func<Grand.Point2d, Grand.Point2d, bool> draw)
        {
            //创建曲线列表线，以二维包围盒
            Grand.Bound2d bd = Grand.Bound2d.Infinity;
            // Edge i joins pts[j] to pts[i]. A non-zero C on the start point asks CreatorArc for
            // an arc, and a null result falls back to a straight segment. Arc bounds are merged so
            // a bulge past the vertices stays inside the swept box.
            List<Grand.Linear2d> ls = new List<Grand.Linear2d>(pts.Count + 1);
            for (int i = 0; i < pts.Count; i++)
            {
                int j = i == 0 ? pts.Count - 1 : i - 1;
                PolyPoint pt1 = pts[j], pt2 = pts[i];
                if (pt1.C == 0)
                {
                    ls.Add(new Grand.SegmentLine2d(pt1.X, pt1.Y, pt2.X, pt2.Y));
                    bd.Add(pt1.To2d()); bd.Add(pt2.To2d());
                    continue;
                }
                Grand.Arc2d? e = Grand.Arc2d.CreatorArc(pt1.To2d(), pt2.To2d(), pt1.C);
                if (e == null)
                {
                    ls.Add(new Grand.SegmentLine2d(pt1.X, pt1.Y, pt2.X, pt2.Y));
                    bd.Add(pt1.To2d()); bd.Add(pt2.To2d());
                    continue;
                }
                ls.Add(e.Value);
                bd.Merge(e.Value.Bounds());
            }

            if (z < 1) z = 1;
            /*扫描线的像素宽度*/
            double len = z * 5;
            /*两条线的距离*/
            double jj = z * 7;

            // Same grid origin and step as the point-list overload.
            double px = bd.X1 / jj, py = bd.Y1 / jj;
            px = Math.Truncate(px) * jj - len;
            py = Math.Truncate(py) * jj - len;
            double bpx = px, bpy = py;
            while (bpy < bd.Y2)
            {
                // XAxis rows pass isX = true so Draw measures along X; YAxis columns pass false
                // and measure along Y.
                if (Draw(new Grand.Point2d(bpx, bpy), Grand.Vector2d.XAxis, ls, jj, len, true, draw)) return;
                bpy += jj;
            }
            bpx = px; bpy = py;
            while (bpx < bd.X2)
            {
                if (Draw(new Grand.Point2d(bpx, bpy), Grand.Vector2d.YAxis, ls, jj, len, false, draw)) return;
                bpx += jj;
            }
        }
        /// <summary>
        /// v is the line direction: segments are tested by sign against v.Rotate90(), and arcs are
        /// intersected with Line2d(v, pt).
        /// </summary>
        private static bool Draw(Grand.Point2d pt, Grand.Vector2d v, List<Grand.Linear2d> ls, double jj, double len, bool isX, Func<Grand.Point2d, Grand.Point2d, bool> draw)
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
                    // A segment end lying on the line is added only when the other end is on the
                    // positive side, so a vertex between neighbours on opposite sides counts once.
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
                        // t marks where the sign changes: d1 = 3 and d2 = -1 give t = 0.75.
                        double t = d1 / (d1 - d2);
                        xs.Add(xx.StartPoint + (xx.EndPoint - xx.StartPoint) * t);
                    }
                }
                else
                {
                    Grand.Arc2d xx = (Grand.Arc2d)ls[i];
                    Grand.Point2d[] points = xx.IntersectPoint(new Grand.Line2d(v, pt));
                    if (points != null) xs.AddRange(points);
                }
            }
            if (xs.Count > 1)
            {
                // Hits are sorted with Point2d's comparison operators, and only the coordinate
                // along the line is kept, X for rows and Y for columns. Consecutive hits form
                // inside spans; because i starts at 1 and steps by 2, an unpaired last hit is
                // skipped.
                xs.Sort((a, b) => a < b ? -1 : (a > b ? 1 : 0));
                double px = isX ? pt.X : pt.Y;
                for (int i = 1; i < xs.Count; i += 2)
                {
                    double x1 = isX ? xs[i - 1].X : xs[i - 1].Y;
                    double x2 = isX ? xs[i].X : xs[i].Y;
                    // Same dash loop as DrawX: each dash starts at px, is len long and is clipped
                    // to the span. px carries over between spans, so dashes stay on the grid.
                    while (px - len < x2)
                    {
                        double xx1 = px;
                        double xx2 = px + len;
                        if (xx1 < x2 && xx2 > x1)
                        {
                            xx1 = Math.Max(x1, xx1);
                            xx2 = Math.Min(x2, xx2);
                            if (isX)
                            {
                                if (draw(new Grand.Point2d(xx1, pt.Y), new Grand.Point2d(xx2, pt.Y)))
                                    return true;
                            }
                            else
                            {
                                if (draw(new Grand.Point2d(pt.X, xx1), new Grand.Point2d(pt.X, xx2)))
                                    return true;
                            }
                        }
                        px += jj;
                    }
                }
            }
            return false;
        }
    }
}
