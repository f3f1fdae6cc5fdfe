/*
 * Keeps a closed outline as a vertex list with its own cached bounding box, and groups such
 * outlines in PolygonList. Vertices added through the constructors, AddPoint or SetAt widen four
 * cached extremes, and Bound, MinPoint and MaxPoint read those back without rescanning. Area and
 * the point test go to Shear; cleanup, offsetting and the boolean operators go to Shear or
 * ShearOffset, wrap each returned path in a new Polygon, and give null instead of an empty list.
 * Division cuts a bar where it crosses the edges. TriangleDiv, the static Correction and Lonely
 * build private circular linked rings of Edge or Edge2 nodes and relink them as they work.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Grand;

namespace Snow
{
    /// <summary>
    /// Vertex order is list order, and edges wrap so that vertex Count-1 joins back to vertex 0.
    /// Points added through List's own Add, Insert or indexer skip InPoint, so the cached box does
    /// not include them.
    /// </summary>
    public class Polygon : List<Point2d>
    {
        #region  构造函数

        /// <summary>
        /// 构建函数
        /// </summary>
        /// <param name="ps">顶点集合</param>
        public Polygon(IList<Point2d> ps)
        {
            // ps must hold at least one point, because ps[0] is read before any check. That point
            // seeds both ends of each range, so the box starts as a single point.
            m_X2 = ps[0].X;
            m_X1 = m_X2;
            m_Y2 = ps[0].Y;
            m_Y1 = m_Y2;
            base.Add(ps[0]);
            for (int i = 1; i < ps.Count; i++)
            {
                InPoint(ps[i]);
                base.Add(ps[i]);
            }
        }


        /// <summary>
        /// An outline that cuts bars (see Division): each cut end is moved offset back from the
        /// edge it meets. A negative offset moves none, the caller lengthening the ends itself.
        /// </summary>
        public Polygon(IList<Point2d> ps, int offset) : this(ps)
        {
            m_Offset = Math.Max(0, offset);
        }

        /// <summary>
        /// This stays 0 when the one-argument constructor is used, so Division then leaves cut ends
        /// exactly on the edges.
        /// </summary>
        private int m_Offset;

        /// <summary>The edges, the last closing back to the first vertex; null below two vertices.</summary>
        public List<SegmentLine2d> Lines
        {
            // Two vertices give two edges, A to B and B to A, because GetLine wraps through At.
            get { return Count < 2 ? null : Enumerable.Range(0, Count).Select(GetLine).ToList(); }
        }

        /// <summary>
        /// This agrees with Lines: once there are two vertices, there is one edge per vertex.
        /// </summary>
        public int LineCount { get { return Count < 2 ? 0 : Count; } }

        public SegmentLine2d GetLine(int i)
        {
            // At wraps i+1, so GetLine(Count-1) runs from the last vertex to the first.
            return new SegmentLine2d(At(i), At(i + 1));
        }

        /// <summary>
        /// Read from the cached extremes, not from a scan of the vertices.
        /// </summary>
        public Point2d MinPoint { get { return new Point2d(m_X1, m_Y1); } }

        public Point2d MaxPoint { get { return new Point2d(m_X2, m_Y2); } }

        /// <summary>A piece of a bar; St and Et mark an end made by a cut at the outline.</summary>
        public class Line
        {
            public Point2d SP, EP;
            public bool St, Et;
            /// <summary>The direction the piece had when made, so a shift that turns it back shows.</summary>
            public readonly Vector2d Vector;

            public Line(Point2d sp, Point2d ep)
            {
                SP = sp;
                EP = ep;
                Vector = (ep - sp).Normal();
            }
        }

        public List<SegmentLine2d> Division(SegmentLine2d l, int keep)
        {
            // The St and Et flags are lost here; only the end points of each piece come back.
            return Division(new Line(l.StartPoint, l.EndPoint), keep).Select(p => new SegmentLine2d(p.SP, p.EP)).ToList();
        }

        /// <summary>
        /// Cuts li where it crosses the edges. Each cut end stands the offset back from its edge,
        /// and pieces that this leaves empty are dropped. keep 2 returns only the pieces inside the
        /// outline; any other value returns every piece, so one not crossed comes back whole.
        /// Example: offset 50, a bar from x=-100 to 1100 through a square 0..1000 gives, with keep
        /// 2, the piece 50..950.
        /// </summary>
        public List<Line> Division(Line li, int keep)
        {
            // ts holds positions along li, measured from SP by projection on Vector: 0 for SP and
            // the projection of EP for the far end. Crossings fall between them, and after sorting
            // each pair of neighbouring entries bounds one piece.
            var s = new SegmentLine2d(li.SP, li.EP);
            var ts = new List<double> { 0, li.Vector * (li.EP - li.SP) };
            // With fewer than two vertices there are no edges, so li comes back as one piece with
            // both flags false.
            foreach (SegmentLine2d e in Lines ?? new List<SegmentLine2d>())
            {
                // Only the first intersection point of each edge is used.
                Point2d[] x = s.IntersectPoint(e);
                if (x != null) ts.Add(li.Vector * (x[0] - li.SP));
            }
            ts.Sort();
            var r = new List<Line>();
            for (int i = 1; i < ts.Count; i++)
            {
                // a and b are rebuilt from the positions rather than taken from the crossing
                // points, so both lie exactly on li.
                Point2d a = li.SP + li.Vector * ts[i - 1], b = li.SP + li.Vector * ts[i];
                // A crossing at a vertex is found on both its edges; the empty piece between goes.
                if (ts[i] - ts[i - 1] < 1e-6 || keep == 2 && PointInPolygon(a + (b - a) * 0.5) == 0) continue;
                // st is true unless the piece starts at SP, and et is true unless it ends at EP,
                // so only ends made at a crossing get the offset.
                bool st = i > 1, et = i < ts.Count - 1;
                a += li.Vector * (st ? m_Offset : 0);
                b -= li.Vector * (et ? m_Offset : 0);
                // A piece shorter than twice the offset turns around and is dropped. With the
                // summary's units and offset 50, a piece from 300 to 380 gives a=350 and b=330, so
                // Vector*(b-a) is -20.
                if (li.Vector * (b - a) > 0) r.Add(new Line(a, b) { St = st, Et = et });
            }
            return r;
        }

        /// <summary>
        /// 构造函数
        /// </summary>
        public Polygon()
        {
            // An empty polygon reports a box at the origin until the first AddPoint replaces it.
            m_Y2 = 0;
            m_X2 = 0;
            m_Y1 = 0;
            m_X1 = 0;
        }
        #endregion

        /// <summary>
        /// 添加顶点
        /// </summary>
        /// <param name="pt">顶点</param>
        public void AddPoint(Point2d pt)
        {
            // The first vertex resets the box instead of widening it, so the zero box from the
            // default constructor does not stay in.
            if (Count == 0)
            {
                m_X2 = pt.X;
                m_X1 = m_X2;
                m_Y2 = pt.Y;
                m_Y1 = m_Y2;
            }
            else
            {
                InPoint(pt);
            }
            base.Add(pt);
        }     

        /// <summary>
        /// 索引功能
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public Point2d At(int index)
        {
            while (index < 0) index += Count;
            while (index >= Count) index -= Count;
            // Count must be nonzero, because the loops step by Count. Any integer wraps: with 4
            // vertices, -1 maps to 3 and 5 maps to 1.
            return base[index];
        }

        /// <summary>
        /// 索引赋值
        /// </summary>
        /// <param name="index"></param>
        /// <param name="value"></param>
        public void SetAt(int index, Point2d value)
        {
            while (index < 0) index += Count;
            while (index >= Count) index -= Count;
            base[index] = value;
            // SetAt only widens the box. If the replaced vertex was an extreme, its old extent
            // stays in MinPoint, MaxPoint and Bound.
            InPoint(value);
        }

        /// <summary>
        /// 重构函数
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            string str = "Snow.Polygon";
            if (Count == 0)
                return str;
            str += "\r\nCount = " + Count;
            str += "\r\nArea = " + Area();
            for (int i = 0; i < Count; i++)
            {
                Point2d ppi = base[i];
                Point2d pt = base[i];
                // Each vertex is written as its index followed by {X, Y}.
                str += "\r\n" + i + " = {" + pt.X + ", " + ppi.Y + "}";
            }
            return str;
        }

        /// <summary>
        /// 面积
        /// </summary>
        /// <returns></returns>
        public double Area()
        {
            // Fewer than three vertices return 0 without calling Shear; otherwise Shear's value is
            // returned unchanged.
            return Count < 3 ? 0 : Shear.Area(this);
        }            

        /// <summary>
        /// 返回包围盒
        /// </summary>
        /// <returns>包围盒</returns>
        public Bound2d Bound
        {
            get
            {
                // A new Bound2d is built on every read, so changing the returned box does not
                // change the polygon.
                Point2d p1 = new Point2d(m_X1, m_Y1);
                Point2d p2 = new Point2d(m_X2, m_Y2);
                Bound2d bound =
                    new Bound2d(p1, p2);
                return bound;
            }
        }

        /// <summary>
        /// 求相对位置
        /// </summary>
        /// <param name="pt">点坐标</param>
        /// <returns></returns>
        public int PointInPolygon(Point2d pt)
        {
         // Below two vertices the answer is 0 without calling Shear, and Division treats 0 as
         // outside.
         return (Count < 2) ? 0 : Shear.PointInPolygon(pt, this);
    
        }

        /// <summary>
        /// 判断是否相交
        /// </summary>
        /// <param name="b">目标图形</param>
        /// <returns></returns>
        public int Intersect(Polygon b)
        {
            // Only the bounding boxes are compared, so two outlines whose boxes overlap give 1
            // even when the shapes themselves are apart.
            return Bound.Intersect(b.Bound) ? 1 : 0;
        }

        /// <summary>
        /// 布尔计算函数--交集
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        public static PolygonList operator &(Polygon a, Polygon b)
        {
            return a.BooleanCal((int)ClipType.ctIntersection, b);
        }
        
        /// <summary>
        /// 布尔计算函数--异或
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        public static PolygonList operator |(Polygon a, Polygon b)
        {
            // The | operator maps to exclusive-or, not union; + is the union.
            return a.BooleanCal((int)ClipType.ctXor, b);
        }
        
        /// <summary>
        /// 布尔计算函数--差集
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        public static PolygonList operator -(Polygon a, Polygon b)
        {
            return a.BooleanCal((int)ClipType.ctDifference, b);
        }

        /// <summary>
        /// 布尔计算函数--并集
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        public static PolygonList operator +(Polygon a, Polygon b)
        {
            return a.BooleanCal((int)ClipType.ctUnion, b);
        }

        /// <summary>
        /// 修正计算
        /// </summary>
        /// <returns></returns>
        public PolygonList Correction()
        {
            // Each stage returns null on an empty result, so callers get either null or at least
            // one Polygon.
            if (Count < 3)
                return null;
            List<Point2d> cPls = Shear.CleanPolygon(this, 2);
            if (cPls == null || cPls.Count == 0)
                return null;
            // Even-odd filling decides which parts of a self-crossing outline stay, so one input
            // can come back as several polygons.
            List<List<Point2d>> sPls = Shear.SimplifyPolygon(cPls, PolyFillType.pftEvenOdd);
            if (sPls == null || sPls.Count == 0)
                return null;
            PolygonList pls = new PolygonList();
            for (int i = 0; i < sPls.Count; i++)
            {
                pls.Add(new Polygon(sPls[i]));
            }
            return pls;
        }

        /// <summary>
        /// 偏移计算
        /// </summary>
        /// <param name="v"></param>
        /// <returns></returns>
        public PolygonList Offset(double v)
        {
            // Corners join in the miter style and the path is treated as closed. Each output path
            // becomes a separate Polygon, and no output gives null.
            ShearOffset co = new ShearOffset(2, 0.25);
            co.AddPath(this, JoinType.jtMiter, EndType.etClosedPolygon);
            List<List<Point2d>> plss = new List<List<Point2d>>();
            co.Execute(ref plss, v);
            int count = plss.Count;
            if (count == 0) return null;
            PolygonList pls = new PolygonList();
            for (int i = 0; i < count; i++)
            {
                pls.Add(new Polygon(plss[i]));
            }
            return pls;

        }

        /// <summary>
        /// this goes in with the flag true and b with false. Both use the non-zero fill rule, and
        /// an empty result gives null, never an empty list.
        /// </summary>
        private PolygonList BooleanCal(int v, Polygon b)
        {
            Shear cl = new Shear(0);
            cl.AddPath(this, true);
            cl.AddPath(b, false);
            List<List<Point2d>> pls = new List<List<Point2d>>();
            cl.Execute((ClipType)v, pls, PolyFillType.pftNonZero, PolyFillType.pftNonZero);
            if (pls.Count == 0) return null;
            PolygonList ply = new PolygonList();
            for (int i = 0; i < pls.Count; i++)
            {
                ply.Add(new Polygon(pls[i]));
            }
            return ply;
        }

        #region  属性
        /// <summary>
        /// The cached box is widened by InPoint and reset only by the first AddPoint on an empty
        /// polygon.
        /// </summary>
        private double m_X1;            //最小的X向值
        private double m_Y1;            //最小的Y向值
        private double m_X2;            //最大的X向值
        private double m_Y2;            //最大的Y向值

        

        #endregion

        #region  私有成员

        /// <summary>
        /// 接受一个顶点，更新包络值
        /// </summary>
        /// <param name="pt">外来顶点</param>
        private void InPoint(Point2d pt)
        {
            // Each extent only moves outward; nothing here shrinks it.
            m_X1 = (m_X1 < pt.X) ? m_X1 : pt.X;
            m_X2 = (m_X2 > pt.X) ? m_X2 : pt.X;
            m_Y1 = (m_Y1 < pt.Y) ? m_Y1 : pt.Y;
            m_Y2 = (m_Y2 > pt.Y) ? m_Y2 : pt.Y;
        }


        #endregion


        /// <summary>
        /// 判断顶点是否共线
        /// </summary>
        /// <param name="pt1"></param>
        /// <param name="pt2"></param>
        /// <param name="pt3"></param>
        /// <param name="dist">距离</param>
        /// <returns></returns>
        private static bool Pt2IsBetweenPt1AndPt3(Point2d pt1, Point2d pt2,
          Point2d pt3, double dist)
        {
            // Any two points within dist of each other give false. Otherwise one axis is compared
            // (X unless pt1 and pt3 share X), and pt2 must lie strictly between them in either
            // order. For pt1.X 10 and pt3.X 0, pt2.X 4 gives false==false, which is true; pt2.X 12
            // gives true==false, which is false. Whether pt2 lies on the line pt1-pt3 is not
            // checked.
            if (pt1.Equals(pt3, dist) || pt1.Equals(pt2, dist) ||
              pt3.Equals(pt2, dist)) return false;
            else if (pt1.X != pt3.X) return (pt2.X > pt1.X) == (pt2.X < pt3.X);
            else return (pt2.Y > pt1.Y) == (pt2.Y < pt3.Y);
        }

        
        /// <summary>
        /// 图形修正
        /// </summary>
        /// <param name="pts"></param>
        /// <param name="dist"></param>
        /// <param name="slopes"></param>
        /// <returns></returns>
        public static Point2d[] Correction(IList<Point2d> pts,double dist,double slopes)
        {
            // Null input gives null output.
            if (pts == null)
                return null;
            int count;
            // Trailing points that repeat pts[0] within dist are dropped as closing copies of the
            // first vertex. count ends as the last index kept.
            for (count = pts.Count - 1; count > 0; count--)
            {
                Point2d p1 = pts[count];
                if (p1.Equals(pts[0], dist))
                    continue;
                else
                    break;
            }

            // Trailing runs of near-equal neighbours then shrink count further.
            while (count > 0)
            {
                if (pts[count].Equals(pts[count - 1], dist))
                    count--;
                else
                    break;
            }
            // A count below 2 means fewer than three points remain.
            if (count < 2)
                return null;
            List<Edge> eds = new List<Edge>((count + 1));

            for (int i = 0; i <= count; i++)
            {
                eds.Add(new Edge(pts[i]));
            }
            // The nodes form a circular doubly linked ring over pts[0..count]. Nodes 0 and count
            // are joined here and the rest in the loop below.
            eds[0].InitEdge(eds[1], eds[count]);
            eds[count].InitEdge(eds[0], eds[count - 1]);

            for (int i = count - 1; i > 0; i--)
            {
                eds[i].InitEdge(eds[i + 1], eds[i - 1]);
            }
            // fp is where output starts, and it must move on when its node is removed. ep marks
            // where a full lap without removal ends the scan, and it is reset at each removal.
            Edge fp = eds[0];
            Edge ap = fp;
            Edge ep = fp;
            while (true)
            {
               
                // A vertex within dist of its successor is removed. Remove returns the successor,
                // which is then tested.
                if (ap.Point.Equals(ap.Next.Point, dist))
                {
                    // A single node pointing to itself stops the scan, and the check after the
                    // loop returns null.
                    if (ap == ap.Next)
                        break;
                    if (ap == fp)
                        fp = ap.Next;
                    ap = ap.Remove();
                    ep = ap;
                    continue;
                }
                // Prev equal to Next means only two nodes remain.
                if (ap.Prev == ap.Next)
                    break;
                else if (Point2d.SlopesEquals(ap.Prev.Point, ap.Point, ap.Next.Point, slopes))
                {
                    // A vertex for which SlopesEquals, with tolerance slopes, holds against its
                    // neighbours is dropped. The scan steps back one node so the previous vertex
                    // is judged again against its new neighbour.
                    if (ap == fp)
                        fp = ap.Next;
                    ap = ap.Remove();
                    ap = ap.Prev;
                    ep = ap;
                    continue;
                }
                else
                {
                    ap = ap.Next;
                    if (ap == ep)
                        break;
                }
            }
            // A ring of two or fewer nodes gives null.
            if (ap.Prev == ap.Next)
                return null;
            //***处理好的数据装载数组内
            List<Point2d> points = new List<Point2d>(pts.Count);

            ap = fp;

            // The ring is read once round from fp, so the result keeps input order minus the
            // removed points.
            do
            {
                points.Add(ap.Point);
                ap = ap.Next;
            } while (ap != fp);
            return points.ToArray();
        }

        /// <summary>
        /// Returns vertex indices into pts, three per triangle; fewer than three points give null.
        /// The Edge ring is built fresh and used up by the division.
        /// </summary>
        public static int[] TriangleDiv(IList<Point2d> pts)
        {
            if (pts == null || pts.Count < 3)
                return null;
            List<int> ids = new List<int>();
            //***构建双向循环链表
            List<Edge> eds = new List<Edge>(pts.Count);
                for (int i = 0; i < pts.Count; i++)
                {
                eds.Add(new Edge(pts[i],i));
                }
            eds[0].InitEdge(eds[1], eds[pts.Count - 1]);
            eds[pts.Count - 1].InitEdge(eds[0], eds[pts.Count - 2]);
            for (int i = pts.Count - 2; i >= 1; i--)
            {
                eds[i].InitEdge(eds[i + 1], eds[i - 1]);
            }
            TriangleDiv2(ids, eds[0]);
           
            return ids.ToArray();
        }

        private static void TriangleDiv2(List<int> datas,Edge e)
        {
            // A ring of three nodes is itself the last triangle.
            if (e.Next.Next == e.Prev)
            {
                datas.Add(e.ID);
                datas.Add(e.Next.ID);
                datas.Add(e.Prev.ID);
                return;
            }
            // Min scans the whole ring for the lowest vertex, taking the leftmost among equal Y.
            Edge p1 = e.Min();
            // p2 is the vertex farthest from the line p1.Prev, p1.Next among those inside
            // triangle p1, p1.Next, p1.Prev. Null means that triangle is an ear and can be cut off.
            Edge p2 = p1.Contains();
            if (p2 == null)
            {
                // Ear case: the triangle is emitted and p1 is removed, leaving a ring one node
                // smaller.
                datas.Add(p1.ID); 
                datas.Add(p1.Next.ID);
                datas.Add(p1.Prev.ID);
                p1 = p1.Remove();
                TriangleDiv2(datas, p1);
            }
            else
            {
                // Otherwise the ring is split along the diagonal p1-p2. Setting p1.Prev to p2 and
                // p2.Next to p1 forms the ring p1, p1.Next, ..., p2.
                Edge p3 = p1.Prev;
                Edge p4 = p2.Next;
                p1.Prev = p2;
                p2.Next = p1;
                TriangleDiv2(datas, p1);
                // The first pass may have removed nodes and rewritten the links of p1 and p2, so
                // both are reset here. p3 and p4 lay outside that ring and still point at p1 and
                // p2, giving the ring p1, p2, p4, ..., p3.
                p1.Prev = p3;
                p1.Next = p2;
                p2.Prev = p1;
                p2.Next = p4;
                TriangleDiv2(datas, p1);
            }
        }

        /// <summary>
        /// A node of a circular doubly linked ring. ID is the vertex index in TriangleDiv and stays
        /// 0 in Correction.
        /// </summary>
        private class Edge
        {
            public Point2d Point;
            public Edge Prev;
            public Edge Next;

            public int ID;

            public Edge(Point2d pt,int id = 0)
            {
                this.Point = pt;
                this.Prev = null;
                this.Next = null;
                this.ID = id;
            }

            public Edge(Point2d pt, Edge p, Edge n)
            {
                this.Point = pt;
                this.Prev = p;
                this.Next = n;
            }

            public void InitEdge(Edge eNext, Edge ePrev)
            {
                this.Next = eNext;
                this.Prev = ePrev;
            }

            public double X
            {
                get { return Point.X; }
            }

            public double Y
            {
                get { return Point.Y; }
            }

            /// <summary>
            /// Unlinks this node and returns its successor; Prev is cleared but Next is kept.
            /// </summary>
            public Edge Remove()
            {
                Prev.Next = Next;
                Next.Prev = Prev;
                Prev = null;
                return Next;
            }

            public Edge Min()
            {  
                Edge p1 = Next;
                Edge p2 = this;
                while (p1 != this)
                {
                    // Strict comparisons keep the first of exact duplicates found after this node.
                    if (p1.Y < p2.Y || p1.Y == p2.Y && p1.X < p2.X)
                    {
                        p2 = p1;
                    }
                    p1 = p1.Next;
                }
                return p2;
            }

            private static bool _Contains(Point2d p1,Point2d p2,Point2d p3,Point2d pt)
            {
                double d1 = (p2 - p1).Rotate90() * (pt - p1);
                double d2 = (p3 - p2).Rotate90() * (pt - p2);
                double d3 = (p1 - p3).Rotate90() * (pt - p3);
                // pt counts as inside unless the three values have mixed signs. A point on an edge
                // gives a zero and counts as inside, and either winding of p1, p2, p3 works.
                return !((d1 < 0 || d2 < 0 || d3 < 0) && (d1 > 0 || d2 > 0 || d3 > 0));
            }

            public Edge Contains()
            {
                Edge result = null;
                // Only vertices other than the two neighbours are tested. Among those inside, the
                // one farthest from the line through the two neighbours wins.
                for (Edge e = Next.Next; e != Prev; e = e.Next)
                {
                    if (_Contains(Point, Next.Point, Prev.Point, e.Point))
                    {
                        if (result == null)
                            result = e;
                        else
                        {
                            Vector2d v = Next.Point - Prev.Point;
                            if (Math.Abs(v % (e.Point - Prev.Point)) > Math.Abs(v % (result.Point - Prev.Point)))
                                result = e;
                        }
                    }
                }
                return result;
            }

        }

        /// <summary>
        /// A node of the ring that Lonely builds. N and Len describe the edge from this node to
        /// Next and are set by SetNext.
        /// </summary>
        private class Edge2
        {
            public Point2d Point;
            public Edge2 Prev;
            public Edge2 Next;
            public Vector2d N;  //前进单位矢量
            public double Len; //前进量

            public Edge2(Point2d pt)
            {
                Point = pt;
            }

            /// <summary>
            /// Links both ways and refreshes N and Len on this node only, not on next.
            /// </summary>
            public Edge2 SetNext(Edge2 next)
            {
                next.Prev = this;
                Next = next;
                N = (next.Point - Point).Normal();
                Len = N * (next.Point - Point);
                return next;
            }

            public bool Probably(Edge2 e)
            {
                // The two edges must run almost exactly opposite.
                if (N * e.N >= -0.9999)
                    return false;
                // e's start must lie within 2 of the line through this edge.
                if (Math.Abs(N.Rotate90() * (e.Point-Point)) >= 2)
                    return false;
                // d1 and d2 are the positions of e's end and start along this edge, from 0 at
                // Point to Len at Next, and their overlap with [0, Len] must exceed 2. Example:
                // this edge from (0,0) to (10,0) and e from (8,1) to (3,1) are opposite and 1
                // apart; d1 is 3, d2 is 8, the overlap is 5, so the result is true.
                double d1 = N * (e.Next.Point - Point);
                double d2 = N * (e.Point - Point);
                if (d1 >= Len || d2 <= 0)
                    return false;
                return (Math.Min(Len,d2) - Math.Max(0,d1) > 2);
            }
        }

        /// <summary>
        /// Splits the outline wherever two edges lie back to back on top of each other, and returns
        /// the pieces left, each cleaned by the static Correction. It needs at least one vertex,
        /// and since it builds its own Edge2 ring the polygon is not changed.
        /// </summary>
        public PolygonList Lonely()
        {
            Edge2 fp = new Edge2(this[0]);
            Edge2 ap = fp;
            for (int i = 1; i < Count; i++)
            {
                ap = ap.SetNext(new Edge2(this[i]));
            }
            // Closing the ring sets the last node's edge back to the first vertex.
            ap.SetNext(fp);
            PolygonList plys = new PolygonList();
            mLonely(plys, fp, ap);
            return plys;
        }

        private void mLonely(PolygonList polys, Edge2 fist, Edge2 last)
        {
            // A ring of one node gives nothing.
            if (fist == last)
                return;
            Edge2 ap = fist;
            Edge2 ep;
            Edge2 ap2;
           while (true)
            {
                // Each node ap is paired in turn with every other node, and the first pair that
                // Probably accepts triggers a split.
                for (ep = ap.Next; ep != ap; ep = ep.Next)
                {
                    if (ap.Probably(ep))
                    {

                        // ap.Next is saved before fp1.SetNext overwrites it, because the second
                        // ring starts there.
                        ap2 = ep.Next;
                        Edge2 fp1 = ap;
                        Edge2 ep1 = ap.Next;
                        Edge2 fp2 = ep;
                        // The first ring runs from ap straight to ep.Next and on back to ap,
                        // skipping ap.Next through ep. It is empty when ep directly precedes ap.
                        if (ap2 != fp1)
                        {
                            Vector2d v = fp1.Point - ap2.Point;
                            // If ap2 lies within 2 of ap, it would leave a near-zero edge, so one
                            // node is skipped. If that lands on fp1, the ring is a lone node and
                            // the call returns at once.
                            if (v.LengthSqrd() <= 4)
                                ap2 = ap2.Next;
                            fp1.SetNext(ap2);
                            mLonely(polys, fp1, ap2);
                        }
                        // The second ring runs from ep to ap.Next and on round to ep. The two
                        // rings share no nodes, so the first recursion does not disturb this one.
                        if (ep1 != fp2)
                        {
                            Vector2d v = fp2.Point - ep1.Point;
                            if (v.LengthSqrd() <= 4)
                                ep1 = ep1.Next;
                            fp2.SetNext(ep1);
                            mLonely(polys, fp2, ep1);
                        }
                        // Once split, this ring is handled only through its two parts.
                        return;
                    }
                }
                // The scan ends after the node before fist has been tried, so every node gets a
                // turn as ap.
                if (fist.Prev == ap)
                    break;
                ap = ap.Next;
            }

            List<Point2d> ps = new List<Point2d>();
            ap = fist;
            do
            {
                ps.Add(ap.Point);
                ap = ap.Next;
            } while (ap != fist);

            // A ring with no matching pair is gathered and passed to Correction with dist 1 and
            // slopes 1. Only results with more than two points become polygons.
            if (ps.Count > 2)
            {
                Point2d[] rs = Polygon.Correction(ps, 1, 1);
                if (rs != null && rs.Length > 2)
                    polys.Add(new Polygon(rs));
            }
        }
    }

}

namespace Snow
{
    /// <summary>
    /// A set of outlines handled together. Its operators combine all of them in one Shear call.
    /// </summary>
    public class PolygonList : List<Polygon>
    {
        /// <summary>
        /// 返回面积
        /// </summary>
        /// <returns></returns>
        public double Area()
        {
            if (Count == 0) return 0;
            else
            {
                double ar = 0d;
                foreach (Polygon polygon in this)
                {
                    // Values are summed as returned, with no absolute value taken.
                    ar += polygon.Area();
                }
                return ar;
            }
        }

        /// <summary>
        /// 返回包围盒
        /// </summary>
        /// <returns>包围盒</returns>
        public Bound2d Bound
        {
            get
            {
                if (Count == 0) return new Bound2d();
                // Each Bound read is a fresh Bound2d, so merging into it leaves the polygons
                // unchanged.
                Bound2d result = this[0].Bound;
                for (int i = 1; i < Count; i++)
                {
                    var b = this[i].Bound;
                    result.Merge(b);
                }
                return result;
            }
        }

        /// <summary>
        /// 返回顶点总数
        /// </summary>
        /// <returns>顶点总数</returns>
        public int AllCount
        {
            get
            {
                int Allcount = 0;
                for (int i = 0; i < Count; i++)
                {
                    Allcount += this[i].Count;
                }
                return Allcount;
            }
        }

        /// <summary>
        /// 重构函数
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            string str = "Snow.PolygonList";
            if (Count == 0)
                return str;
            str += "\r\nCount = " + Count;
            str += "\r\nArea = " + Area();
            for (int i = 0; i < Count; i++)
            {
                str += "\r\n<" + i + "> -----------";
                str += "\r\n" + this[i].ToString();
            }
            return str;
        }
        #region   布尔运算

        public static PolygonList operator +(PolygonList a, PolygonList b)
        {
            return a.BooleanCal((int)ClipType.ctUnion, b);
        }

        public static PolygonList operator +(PolygonList a, Polygon b)
        {
            return a.BooleanCal((int)ClipType.ctUnion, b);
        }

        public static PolygonList operator -(PolygonList a, PolygonList b)
        {
            return a.BooleanCal((int)ClipType.ctDifference, b);
        }

        public static PolygonList operator -(PolygonList a, Polygon b)
        {
            return a.BooleanCal((int)ClipType.ctDifference, b);
        }

        public static PolygonList operator &(PolygonList a, PolygonList b)
        {
            return a.BooleanCal((int)ClipType.ctIntersection, b);
        }

        public static PolygonList operator &(PolygonList a, Polygon b)
        {
            return a.BooleanCal((int)ClipType.ctIntersection, b);
        }

        public static PolygonList operator |(PolygonList a, PolygonList b)
        {
            return a.BooleanCal((int)ClipType.ctXor, b);
        }

        public static PolygonList operator |(PolygonList a, Polygon b)
        {
            return a.BooleanCal((int)ClipType.ctXor, b);
        }
        #endregion

        /// <summary>
        /// 修正计算
        /// </summary>
        /// <returns></returns>
        public PolygonList Correction()
        {
            // Polygons that clean to nothing are skipped, and null comes back when none survive.
            if (Count == 0)
                return null;
            var b = this.Bound;

            PolygonList pls = new PolygonList();
            for (int i = 0; i < Count; i++)
            {
                PolygonList pls1 = this[i].Correction();
                if (pls1 != null)
                    pls.AddRange(pls1);
            }
            if (pls.Count == 0)
                return null;
            return pls;
        }

        private PolygonList BooleanCal(int v, PolygonList b)
        {
            // Either side being empty gives null, so a - empty is null rather than a copy of a.
            if (Count == 0 || b.Count == 0) return null;
            // Each Polygon is itself a List<Point2d>, so the cast passes the vertex lists
            // directly.
            List<List<Point2d>> listA = this.Select(a => (List<Point2d>)a).ToList();
            List<List<Point2d>> listB = b.Select(a => (List<Point2d>)a).ToList();
            Shear cl = new Shear(0);
            cl.AddPaths(listA, true);
            cl.AddPaths(listB, false);
            List<List<Point2d>> pls = new List<List<Point2d>>();
            cl.Execute((ClipType)v, pls, PolyFillType.pftNonZero, PolyFillType.pftNonZero);
            if (pls.Count == 0) return null;
            PolygonList ply = new PolygonList();
            for (int i = 0; i < pls.Count; i++)
            {
                ply.Add(new Polygon(pls[i]));
            }
            return ply;
        }

        private PolygonList BooleanCal(int v, Polygon b)
        {
            // Only this list is checked for emptiness; b goes in as given.
            if (Count == 0) return null;
            List<List<Point2d>> listA = this.Select(a => (List<Point2d>)a).ToList();
            List<List<Point2d>> listB = new List<List<Point2d>>() { b };
            Shear cl = new Shear(0);
            cl.AddPaths(listA, true);
            cl.AddPaths(listB, false);
            List<List<Point2d>> pls = new List<List<Point2d>>();
            cl.Execute((ClipType)v, pls, PolyFillType.pftNonZero, PolyFillType.pftNonZero);
            if (pls.Count == 0) return null;
            PolygonList ply = new PolygonList();
            for (int i = 0; i < pls.Count; i++)
            {
                ply.Add(new Polygon(pls[i]));
            }
            return ply;
        }
    }
}
