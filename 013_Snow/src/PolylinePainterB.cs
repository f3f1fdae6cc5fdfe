/*
 * Fills a straight-edged closed outline with short dashes laid along horizontal rows and then
 * vertical columns. FillPolyline precomputes each edge's slope and the bounding box, aligns the
 * first row and column to a multiple of the grid step, and calls DrawX once per row and DrawY once
 * per column. Each of these intersects its scanline with the edges, pairs the sorted crossings
 * into inside spans and emits dashes clipped to those spans. A true return from draw ends the
 * fill.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grand;
using System.Windows.Forms;

namespace Snow
{
    /// <summary>填充表格线</summary>
    public static class PolylinePainterB
    {
        /// <summary>
        /// 在图形区域内填充直线
        /// </summary>
        /// <param name="len">直线的扫描宽度</param>
        /// <param name="pt">直线的位置</param>
        static bool DrawX(Grand.Point2d pt, double[] fns, IList<Grand.Point2d> pts, double jj, double len, Func<Grand.Point2d, Grand.Point2d, bool> draw)
        {
            // Called with jj as the dash spacing and len as half the dash length, so each dash is
            // centred on px.
            List<double> xs = new List<double>();
            for (int i = 0; i < pts.Count; i++)
            {
                int j = i == 0 ? pts.Count - 1 : i - 1;
                Grand.Point2d pt1 = pts[j], pt2 = pts[i];

                if (pt1 == pt2) continue;
                // Half-open test: an edge counts only if one end is above pt.Y and the other is at
                // or below it. A vertex on the scanline is therefore counted once, and horizontal
                // edges are never crossed.
                if (pt1.Y > pt.Y && pt2.Y > pt.Y) continue;
                if (pt1.Y <= pt.Y && pt2.Y <= pt.Y) continue;
                if (pt1.X == pt2.X)
                {
                    xs.Add(pt1.X);
                    continue;
                }
                // fns[i] is the slope of edge j→i, so dividing the height difference by it gives
                // the X run: from (0,0) to (4,2) the slope is 0.5, and at Y = 1 this gives t = 2
                // and x = 2.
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
                // px is not reset between spans, so dashes stay on one grid along the whole row.
                // Positions whose dash misses the span still advance px, and a span that lies
                // wholly behind px gets no dashes.
                while (px - len < x2)
                {
                    double xx1 = px - len;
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
                // The same slope is used the other way round: the X distance times the slope is
                // the Y rise along the edge.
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
                    double yy1 = py - len;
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
            // fns holds dy/dx for each edge ending at vertex i. Vertical and horizontal edges
            // leave 0, and DrawX and DrawY never divide or multiply by it because they handle
            // those edges separately.
            double[] fns = new double[pts.Count];
            for (int i = 0; i < pts.Count; i++)
            {
                int j = i == 0 ? pts.Count - 1 : i - 1;
                Grand.Vector2d v = pts[i] - pts[j];
                if (v.X != 0 && v.Y != 0)
                    fns[i] = v.Y / v.X;
                bd.Add(pts[i]);
            }

            // A z below 1 is raised to 1, so the grid never gets finer than the base sizes.
            if (z < 1) z = 1;
            /*两条线的距离*/
            double jj = z * 6;
            /*扫描线的像素宽度*/
            double len = z * 12;
            /*扫描线的粗细一半*/
            double wz = z * 1.5;

            // X1/jj is truncated toward zero to a grid index, then stepped back one jj when that
            // index is odd, so the start sits on an even index: with jj = 6, X1 = 25 gives 4·6 =
            // 24, and X1 = 31 gives 5·6 − 6 = 24.
            double px = bd.X1 / jj, py = bd.Y1 / jj;
            px = Math.Truncate(px);
            py = Math.Truncate(py);

            bool isx = (int)Math.Abs(px) % 2 == 0, isy = (int)Math.Abs(py) % 2 == 0;
            px *= jj;
            py *= jj;
            px -= isx ? 0 : jj;
            py -= isy ? 0 : jj;
            double bpx = px, bpy = py;
            while (bpy < bd.Y2)
            {
                // DrawX receives len = 12z as its spacing and wz = 1.5z as half the dash length,
                // giving 3z dashes every 12z. bpx moves alternately forward and back by jj = 6z,
                // so neighbouring rows are offset by half the dash spacing.
                if (DrawX(new Grand.Point2d(bpx, bpy), fns, pts, len, wz, draw)) return;
                bpx += isx ? jj : -jj;
                isx = !isx;
                bpy += jj;
            }
            // Columns reuse the same origin and stagger their start Y the same way through isy.
            bpx = px; bpy = py;
            while (bpx < bd.X2)
            {
                if (DrawY(new Grand.Point2d(bpx, bpy), fns, pts, len, wz, draw)) return;
                bpy += isy ? jj : -jj;
                isy = !isy;
                bpx += jj;
            }
        }
    }
}
