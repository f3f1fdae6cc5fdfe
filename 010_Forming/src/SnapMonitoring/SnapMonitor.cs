/*
 * Finds a snap point near the cursor by having figures draw themselves into a Monitor that tests
 * geometry instead of painting it. Any endpoint, vertex or circle centre within 5 pixels of the
 * cursor sets snapResult at once, and every later call then returns early. Straight pieces and
 * arcs that cross the world box m_Bnd are queued as SnapCandidate entries. After drawing,
 * ResolveSnap prefers a crossing of two queued pieces inside the box, then a perpendicular foot or
 * nearest point on a queued segment. All drawing must finish before ResolveSnap is called and
 * snapResult is read.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using Forming;

namespace SnapMonitoring
{
    /// <summary>定义匹配类;用于单步匹配，其位置精度与控件相关</summary>
    class SnapMonitor : Monitor
    {
        /// <summary>
        /// Supplies the view for world/device conversion, plus the PendingPoint and GripSize that
        /// SnapCandidate.TrySnap uses.
        /// </summary>
        Forming.Forming form;           // 当前显示的控件
        /// <summary>
        /// Cursor position in device pixels. Endpoint tests compare against it after converting
        /// world points to device coordinates.
        /// </summary>
        Point sptm;                     // 光标点
        /// <summary>输出的匹配点</summary>
        internal PointMarkers.SnapMarker snapResult;
        /// <summary>
        /// Entries are queued in drawing order, and that order decides which candidate wins in
        /// ResolveSnap.
        /// </summary>
        List<SnapCandidate> m_mingseg;  // 匹配对象，本地定义的结构
        Boundf m_Bnd;                   // 匹配范围

        /// <summary>初始化<c>SnapMonitor</c>类的一个新实例</summary>
        /// <param name="form">绘制对象(控件)</param>
        /// <param name="bnd">匹配范围</param>
        /// <param name="pt">光标点</param>
        internal SnapMonitor(Forming.Forming form, Boundf bnd, Point pt)
        {
            m_mingseg = new List<SnapCandidate>(10);
            this.form = form;
            m_Bnd = bnd;
            sptm = pt;
        }

        /// <summary>匹配点的处理</summary>
        internal void ResolveSnap()
        {
            // A direct hit found while drawing takes precedence, so nothing more is done. With no
            // candidates the result stays null.
            if (snapResult != null || m_mingseg.Count == 0) return;
            // Two queued pieces that cross inside the box snap to their crossing.
            for (var i = 0; i < m_mingseg.Count; i++)
                for (var j = i + 1; j < m_mingseg.Count; j++)
                {
                    // Each unordered pair is tried once (j > i), and only the first returned
                    // crossing point is checked. The first pair whose point lies inside m_Bnd
                    // wins.
                    Pointf[] cross = m_mingseg[i].Line.Intersect(m_mingseg[j].Line);
                    if (cross != null && m_Bnd.Contains(cross[0]))
                    {
                        snapResult = new IntersectionMarkers.IntersectionMarker(cross[0]);
                        return;
                    }
                }
            // Candidates are tried in queue order with the cursor in world coordinates. Arc
            // candidates return null from TrySnap, so only segments can produce a result here.
            Pointf p11 = form.View.DeviceToWorld(sptm);
            for (var k = 0; k < m_mingseg.Count; k++)
            {
                snapResult = m_mingseg[k].TrySnap(p11, form);
                if (snapResult != null) break;
            }
        }

        /// <summary>设置颜色</summary>
        public override void SetColor(Color color)
        {
        }

        /// <summary>光标是否在极限内</summary>
        /// <param name="p1">直线点</param>
        /// <returns>在内 TRUE，不在 FALSE</returns>
        bool PointInMinap(Pointf p1)
        {
            Point p0 = form.View.WorldToDevice(p1);
            // Both axis differences must be below 5 pixels, a 9×9-pixel square. With the cursor at
            // (100,100), a point mapping to (104,96) hits and one at (105,100) does not.
            if (Math.Abs(p0.X - sptm.X) < 5 && Math.Abs(p0.Y - sptm.Y) < 5)
            {
                snapResult = new PointMarkers.SnapMarker(p1);
                return true;
            }
            return false;
        }

        /// <summary>光标是否在极限内</summary>
        /// <param name="p1">直线点</param>
        /// <returns>在内 TRUE，不在 FALSE</returns>
        bool PointInMinap1(Pointf p1)
        {
            Point p0 = form.View.WorldToDevice(p1);
            if (Math.Abs(p0.X - sptm.X) < 5 && Math.Abs(p0.Y - sptm.Y) < 5)
            {
                snapResult = new PointMarkers.SnapMarker(p1);
                // Same test as PointInMinap, but the marker gets a centre label; FillCircle uses
                // this for circle centres.
                snapResult.Label = "圆心";
                return true;
            }
            return false;
        }

        /// <summary>线段位置分析</summary>
        /// <param name="a">线段</param>
        /// <returns>有交点 TRUE，无交点  FALSE</returns>
        bool Intersecr(Segment a)
        {
            // Queues the segment for ResolveSnap and returns false.
            m_mingseg.Add(new SnapCandidate(a));
            return false;
        }

        /// <summary>绘制直线段</summary>
        public override void DrawLine(float x1, float y1, float x2, float y2)
        {
            if (snapResult != null) return;
            // Routed to the point overload, which does the endpoint and box tests.
            DrawLine(new Pointf(x1, y1), new Pointf(x2, y2));
        }

        /// <summary>绘制直线段</summary>
        public override void DrawLine(Pointf p1, Pointf p2)
        {
            if (snapResult != null) return;
            // Endpoint hits are checked before the segment itself, p1 first.
            if (PointInMinap(p1)) return;
            if (PointInMinap(p2)) return;
            Segment p = new Segment(p1, p2);
            // Only segments that m_Bnd reports as INTERSECT are queued.
            if (m_Bnd.Intersect(p) == SEGMENT_INTERS.INTERSECT)
                Intersecr(p);
        }

        /// <summary>设置编辑的字符串，如“层1线”</summary>
        public override void SetEdit(string v)
        {
        }

        /// <summary>绘制文本</summary>
        /// <param name="text">文本串</param>
        /// <param name="pt">文本串放置的位置</param>
        /// <param name="size">文字的大小</param>
        /// <param name="angle">文本串的旋转角</param>
        /// <param name="alignment">对齐方式(1中1 2中2 4右1 8右2)</param>
        public override void DrawText(string text, Pointf pt, float size, float angle, int alignment, float xscale)
        {
        }

        /// <summary>绘制路径</summary>
        internal override void DrawPath(GraphicsPath path)
        {
        }

        /// <summary>绘制典型线</summary>
        public override void DrawPolyline(IList<VertexF> pts, float w, bool closed)
        {
            if (snapResult != null) return;
            int n = pts.Count;
            // Every vertex is checked for a direct hit before any edge is queued, so a hit on the
            // last vertex still beats crossings of earlier edges.
            for (var k = 0; k < n; k++)
            {
                if (PointInMinap(pts[k].Point) == true) return;
            }
            // Same edge walk as in BoundsMonitor: n-1 edges when open, plus the wrap from the last
            // vertex to pts[0] when closed.
            if (!closed) n--;
            for (var k = 0; k < n; k++)
            {
                VertexF p1 = k == pts.Count - 1 ? pts[0] : pts[k + 1];
                if (pts[k].Bulge == 0)
                {
                    Segment p = new Segment(pts[k].Point, p1.Point);
                    if (m_Bnd.Intersect(p) == SEGMENT_INTERS.INTERSECT && Intersecr(p)) return;
                }
                else
                {
                    // Arc edges go through DrawArc, which repeats the endpoint tests and queues
                    // the arc itself.
                    DrawArc(pts[k].Point, p1.Point, pts[k].Bulge);
                }
            }
        }

        public override void DrawPolyline(IList<Pointf> pts, float w, bool closed)
        {
            if (snapResult != null) return;
            for (var k = 0; k < pts.Count; k++)
            {
                if (PointInMinap(pts[k]) == true) return;
            }
            int d, n;
            n = pts.Count;
            // d holds the previous index. Closed starts with d = n-1, so the first edge runs from
            // last to first; open starts with d = 0 and skips k = 0. Three closed points give
            // edges 2-0, 0-1, 1-2, while open gives 0-1, 1-2. A single point gives no edge.
            d = closed ? n - 1 : 0;
            for (var k = 0; k < n; k++)
            {
                if (d != k)
                {
                    Segment p = new Segment(pts[d], pts[k]);
                    if (m_Bnd.Intersect(p) == SEGMENT_INTERS.INTERSECT && Intersecr(p)) return;
                }
                d = k;
            }
        }

        /// <summary>绘制圆弧</summary>
        public override void DrawArc(Pointf sp, Pointf ep, float bulge)
        {
            if (snapResult != null) return;
            if (PointInMinap(sp) == true) return;
            if (PointInMinap(ep) == true) return;
            Arcf arc = new Arcf(sp, ep, bulge);
            // The arc is queued only when Arcf.Intersect against the box returns 2.
            if (arc.Intersect(m_Bnd) == 2)
                m_mingseg.Add(new SnapCandidate(arc));
        }

        /// <summary>绘制圆弧</summary>
        public override void DrawArc(Arcf arc)
        {
            if (snapResult != null) return;
            if (PointInMinap(arc.StartPoint) == true) return;
            if (PointInMinap(arc.EndPoint) == true) return;
            if (arc.Intersect(m_Bnd) == 2)
                m_mingseg.Add(new SnapCandidate(arc));
        }

        /// <summary>绘制填充圆</summary>
        /// <param name="pt">圆心</param>
        /// <param name="r">半径</param>
        public override void FillCircle(Pointf pt, float r)
        {
            if (snapResult != null) return;
            // Only the centre is tested; the radius plays no part in snapping.
            PointInMinap1(pt);
        }

        /// <summary>绘制覆盖</summary>
        public override void Around(IList<VertexF> pts, int swg, int ewg, float r, float w)
        {
        }

    #region SnapCandidate
        /// <summary>本地定义的类，用于匹配对象</summary>
        class SnapCandidate
        {
            /// <summary>
            /// Holds either a Segment or an Arcf, and the type tests in Line and TrySnap pick the
            /// branch.
            /// </summary>
            object m_pt;            // 线段
            Vectorf m_dir;      // 方向

            /// <summary>构造一个直线段匹配</summary>
            /// <param name="seg">直线段</param>
            public SnapCandidate(Segment seg)
            {
                m_pt = seg;
                // TrySnap uses this as the segment's direction, projecting onto it to get
                // distances along the segment. Arc candidates leave it at its default.
                m_dir = seg.Vector.Normal();
            }

            /// <summary>构造一个弧段匹配</summary>
            /// <param name="arc">弧段</param>
            public SnapCandidate(Arcf arc)
            {
                m_pt = arc;
            }

            /// <summary>The piece as a Linear, for crossings.</summary>
            internal Linear Line
            {
                get
                {
                    // A fresh SLine or ArcLine is built on every access, for the crossing tests in
                    // ResolveSnap.
                    if (m_pt is Segment) return new SLine(((Segment)m_pt).Start, ((Segment)m_pt).End);
                    Arcf arc = (Arcf)m_pt;
                    return new ArcLine(arc.Center, arc.Radius, arc.SAngle, arc.EAngle);
                }
            }

            /// <summary>开始匹配</summary>
            /// <param name="p">光标点</param>
            /// <returns>有匹配则返回匹配点，没有则 null</returns>
            public PointMarkers.SnapMarker TrySnap(Pointf p, Forming.Forming form)
            {
                if (m_pt is Segment)
                {
                    Segment seg = (Segment)m_pt;
                    // For a unit m_dir, d0 is the segment length and d1 the cursor's projection
                    // along it. The snap is accepted only strictly between the ends. Segment
                    // (0,0)-(10,0) with cursor (4,3) gives d0 = 10, d1 = 4 and mpt = (4,0).
                    float d0 = m_dir * seg.Vector;
                    float d1 = m_dir * (p - seg.Start);
                    if (d1 > 0 && d1 < d0)
                    {
                        Pointf mpt = seg.Start + m_dir * d1;
                        // 角点匹配
                        if (form.PendingPoint != null)
                        {
                            // md is the pending point projected onto the segment, that is, the
                            // foot of its perpendicular. It is tried only when m_dir.Position(vv)
                            // is nonzero and the foot lies strictly inside the segment. If md is
                            // within GripSize pixels of mpt on both axes, the foot is offered
                            // instead of the nearest point.
                            Vectorf vv = form.PendingPoint.Value - seg.Start;
                            if (m_dir.Position(vv) != 0)
                            {
                                d1 = m_dir * vv;
                                if (d1 > 0 && d1 < d0)
                                {
                                    Pointf md = seg.Start + m_dir * d1;
                                    Point mdc = form.View.WorldToDevice(mpt);
                                    Point mdi = form.View.WorldToDevice(md);
                                    if (Math.Abs(mdc.X - mdi.X) < form.GripSize && Math.Abs(mdc.Y - mdi.Y) < form.GripSize)
                                    {
                                        return new FootMarkers.FootMarker(md);
                                    }
                                }
                            }
                        }
                        return new NearestPointMarkers.NearestPointMarker(mpt);
                    }
                }
                // Arcs, and segments whose projection falls outside them, give no snap.
                return null;
            }
        }
    #endregion
    }
}
